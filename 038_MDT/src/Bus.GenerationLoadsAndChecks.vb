Imports System.Numerics
Imports Common.Collections
Imports Common.Databinding
Imports Common.Logging
Imports Common.Tuples
Imports Common.Util

Partial Public Class Bus
  Inherits Node

#Region "Fields"

#End Region ' Fields

#Region "SRC"

#End Region ' SRC

#Region "Computations"

  ''' <summary>
  ''' A count of all the fossil generators on this bus that are not in a NULL state.
  ''' </summary>
  Public ReadOnly Property NumberNonNullFossilGenerators As Integer
    Get
      ' Each of the three fossil lists adds 1 per generator whose IsNull is False, so null-state
      ' generators still sit in the lists but are not counted here. Solar, wind and hydro are not
      ' fossil and are left out. Empty lists add 0.
      Return myDGens.Sum(Function(g) If(g.IsNull, 0, 1)) + myNGGens.Sum(Function(g) If(g.IsNull, 0, 1)) + myPGens.Sum(Function(g) If(g.IsNull, 0, 1))
    End Get
  End Property

  <System.ComponentModel.Description("The total amount of diesel generation on this bus that is not subject to modification by the model (non-variable).")>
  Public ReadOnly Property FixedDieselGeneration As Double
    Get
      Return FixedGeneration(Of DieselGeneratorSpec, DieselGenerator)(DieselGenerators)
    End Get
  End Property ' FixedDieselGeneration

  Public Shared ReadOnly Property FixedDieselGenerationDescription As String
    Get
      ' The property name is passed as a string, so renaming FixedDieselGeneration means updating
      ' this string to match.
      Return GetDisplayValue(GetType(Bus), "FixedDieselGeneration")
    End Get
  End Property

  <System.ComponentModel.Description("The maximum amount of diesel generation that this bus could contain depending on variable selections.")>
  Public ReadOnly Property MaxPossibleDieselGeneration As Double
    Get
      Return MaxPossibleGeneration(Of DieselGeneratorSpec, DieselGenerator)(DieselGenerators)
    End Get
  End Property ' MaxPossibleDieselGeneration

  Public Shared ReadOnly Property MaxPossibleDieselGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "MaxPossibleDieselGeneration")
    End Get
  End Property

  <System.ComponentModel.Description("The minimum amount of diesel generation that this bus could contain depending on variable selections.")>
  Public ReadOnly Property MinPossibleDieselGeneration As Double
    Get
      Return MinPossibleGeneration(Of DieselGeneratorSpec, DieselGenerator)(DieselGenerators)
    End Get
  End Property ' MinPossibleDieselGeneration

  Public Shared ReadOnly Property MinPossibleDieselGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "MinPossibleDieselGeneration")
    End Get
  End Property

  <System.ComponentModel.Description("The maximum amount of natural gas generation that this bus could contain depending on variable selections.")>
  Public ReadOnly Property MaxPossibleNaturalGasGeneration As Double
    Get
      Return MaxPossibleGeneration(Of NaturalGasGeneratorSpec, NaturalGasGenerator)(NaturalGasGenerators)
    End Get
  End Property ' MaxPossibleNaturalGasGeneration

  Public Shared ReadOnly Property MaxPossibleNaturalGasGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "MaxPossibleNaturalGasGeneration")
    End Get
  End Property

  <System.ComponentModel.Description("The minimum amount of natural gas generation that this bus could contain depending on variable selections.")>
  Public ReadOnly Property MinPossibleNaturalGasGeneration As Double
    Get
      Return MinPossibleGeneration(Of NaturalGasGeneratorSpec, NaturalGasGenerator)(NaturalGasGenerators)
    End Get
  End Property ' MinPossibleNaturalGasGeneration

  Public Shared ReadOnly Property MinPossibleNaturalGasGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "MinPossibleNaturalGasGeneration")
    End Get
  End Property

  <System.ComponentModel.Description("The total amount of natural gas generation on this bus that is not subject to modification by the model (non-variable).")>
  Public ReadOnly Property FixedNaturalGasGeneration As Double
    Get
      Return FixedGeneration(Of NaturalGasGeneratorSpec, NaturalGasGenerator)(NaturalGasGenerators)
    End Get
  End Property ' FixedNaturalGasGeneration

  Public Shared ReadOnly Property FixedNaturalGasGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "FixedNaturalGasGeneration")
    End Get
  End Property

  <System.ComponentModel.Description("The maximum amount of propane generation that this bus could contain depending on variable selections.")>
  Public ReadOnly Property MaxPossiblePropaneGeneration As Double
    Get
      Return MaxPossibleGeneration(Of PropaneGeneratorSpec, PropaneGenerator)(PropaneGenerators)
    End Get
  End Property ' MaxPossiblePropaneGeneration

  Public Shared ReadOnly Property MaxPossiblePropaneGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "MaxPossiblePropaneGeneration")
    End Get
  End Property

  <System.ComponentModel.Description("The minimum amount of propane generation that this bus could contain depending on variable selections.")>
  Public ReadOnly Property MinPossiblePropaneGeneration As Double
    Get
      Return MinPossibleGeneration(Of PropaneGeneratorSpec, PropaneGenerator)(PropaneGenerators)
    End Get
  End Property ' MinPossiblePropaneGeneration

  Public Shared ReadOnly Property MinPossiblePropaneGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "MinPossiblePropaneGeneration")
    End Get
  End Property

  <System.ComponentModel.Description("The total amount of propane generation on this bus that is not subject to modification by the model (non-variable).")>
  Public ReadOnly Property FixedPropaneGeneration As Double
    Get
      Return FixedGeneration(Of PropaneGeneratorSpec, PropaneGenerator)(PropaneGenerators)
    End Get
  End Property ' FixedPropaneGeneration

  Public Shared ReadOnly Property FixedPropaneGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "FixedPropaneGeneration")
    End Get
  End Property

  ''' <summary>
  ''' The total amount of solar generation on this bus that is not subject to modification by the model (non-variable).
  ''' </summary>
  <System.ComponentModel.Description("The total amount of solar generation on this bus that is not subject to modification by the model (non-variable).")>
  Public ReadOnly Property FixedSolarGeneration As Double
    Get
      Return FixedGeneration(Of SolarGeneratorSpec, SolarGenerator)(SolarGenerators)
    End Get
  End Property ' FixedSolarGeneration

  Public Shared ReadOnly Property FixedSolarGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "FixedSolarGeneration")
    End Get
  End Property

  <System.ComponentModel.Description("The maximum amount of solar generation that this bus could contain depending on variable selections.")>
  Public ReadOnly Property MaxPossibleSolarGeneration As Double
    Get
      Return MaxPossibleGeneration(Of SolarGeneratorSpec, SolarGenerator)(SolarGenerators)
    End Get
  End Property ' MaxPossibleSolarGeneration

  Public Shared ReadOnly Property MaxPossibleSolarGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "MaxPossibleSolarGeneration")
    End Get
  End Property

  <System.ComponentModel.Description("The minimum amount of solar generation that this bus could contain depending on variable selections.")>
  Public ReadOnly Property MinPossibleSolarGeneration As Double
    Get
      Return MinPossibleGeneration(Of SolarGeneratorSpec, SolarGenerator)(SolarGenerators)
    End Get
  End Property ' MinPossibleSolarGeneration

  Public Shared ReadOnly Property MinPossibleSolarGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "MinPossibleSolarGeneration")
    End Get
  End Property

  <System.ComponentModel.Description("The total amount of wind generation on this bus that is not subject to modification by the model (non-variable).")>
  Public ReadOnly Property FixedWindGeneration As Double
    Get
      Return FixedGeneration(Of WindGeneratorSpec, WindGenerator)(WindGenerators)
    End Get
  End Property ' FixedWindGeneration

  Public Shared ReadOnly Property FixedWindGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "FixedWindGeneration")
    End Get
  End Property

  <System.ComponentModel.Description("The maximum amount of wind generation that this bus could contain depending on variable selections.")>
  Public ReadOnly Property MaxPossibleWindGeneration As Double
    Get
      Return MaxPossibleGeneration(Of WindGeneratorSpec, WindGenerator)(WindGenerators)
    End Get
  End Property ' MaxPossibleWindGeneration

  Public Shared ReadOnly Property MaxPossibleWindGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "MaxPossibleWindGeneration")
    End Get
  End Property

  <System.ComponentModel.Description("The minimum amount of wind generation that this bus could contain depending on variable selections.")>
  Public ReadOnly Property MinPossibleWindGeneration As Double
    Get
      Return MinPossibleGeneration(Of WindGeneratorSpec, WindGenerator)(WindGenerators)
    End Get
  End Property ' MinPossibleWindGeneration

  Public Shared ReadOnly Property MinPossibleWindGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "MinPossibleWindGeneration")
    End Get
  End Property

  <System.ComponentModel.Description("The total amount of hydro generation on this bus that is not subject to modification by the model (non-variable).")>
  Public ReadOnly Property FixedHydroGeneration As Double
    Get
      Return FixedGeneration(Of HydroGeneratorSpec, HydroGenerator)(HydroGenerators)
    End Get
  End Property

  Public Shared ReadOnly Property FixedHydroGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "FixedHydroGeneration")
    End Get
  End Property

  <System.ComponentModel.Description("The maximum amount of hydro generation that this bus could contain depending on variable selections.")>
  Public ReadOnly Property MaxPossibleHydroGeneration As Double
    Get
      Return MaxPossibleGeneration(Of HydroGeneratorSpec, HydroGenerator)(HydroGenerators)
    End Get
  End Property ' MaxPossibleHydroGeneration

  Public Shared ReadOnly Property MaxPossibleHydroGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "MaxPossibleHydroGeneration")
    End Get
  End Property

  <System.ComponentModel.Description("The minimum amount of hydro generation that this bus could contain depending on variable selections.")>
  Public ReadOnly Property MinPossibleHydroGeneration As Double
    Get
      Return MinPossibleGeneration(Of HydroGeneratorSpec, HydroGenerator)(HydroGenerators)
    End Get
  End Property ' MinPossibleHydroGeneration

  Public Shared ReadOnly Property MinPossibleHydroGenerationDescription As String
    Get
      Return GetDisplayValue(GetType(Bus), "MinPossibleHydroGeneration")
    End Get
  End Property

  ''' <summary>
  ''' Computes the total size of the search space that an optimizer would need to explore based on all previous type and state selections.
  ''' Generators use their 'adjusted' behavior mode to deal with the idea that generators that start out off cannot be turned on by the optimizer.
  ''' Sources that are not implementing state or type changes apply the effects to this bus as well (e.g., the "IsComplexOption" state).
  ''' </summary>
  Public Overridable Function ComputeSizeOfSearchSpace() As BigInteger
    ' Only these nine lists feed the search-space size; load sections are not part of it. A new
    ' asset list on the bus adds nothing to the count unless it is added to this array. The result
    ' is a BigInteger, so large sizes are not cut off at a fixed integer width.
    Return AccountSolutionSpaceSize({myDGens, myNGGens, mySGens, myWGens, myBats, myUPSs, myInverters, myHGens, myPGens})
  End Function ' ComputeSizeOfSearchSpace() as BigInteger

  ''' <summary>
  ''' Returns true if this bus has any active/possible load.
  ''' No check of network-flow presence is conducted.
  ''' </summary>
  Public ReadOnly Property HasLoads As Boolean
    Get
      Return myLoadSects.Count > 0
    End Get
  End Property

  ''' <summary>
  ''' Returns true if this bus has any active/possible generation.
  ''' No check of network-flow presence is conducted.
  ''' </summary>
  Public ReadOnly Property HasGeneration As Boolean
    Get
      ' Counts every generator, including ones in a null state. Batteries, inverters and UPSs are
      ' not generation here.
      Return myDGens.Count + myNGGens.Count + myPGens.Count + mySGens.Count + myWGens.Count + myHGens.Count > 0
    End Get
  End Property

  ''' <summary>
  ''' Returns true if this bus has any active/possible generation that has support at all for flowing across the network.
  ''' </summary>
  Public ReadOnly Property HasNetworkedGeneration As Boolean
    Get

      ' Without any generators none can be networked, so the per-type scans are skipped.
      If Not HasGeneration Then Return False

      'Check for networked generation
      If HasAnyNetworkedGens(Of DieselGeneratorSpec, DieselGenerator)(myDGens) Then Return True
      ' The scan order only decides which check returns first; the result is the same for any
      ' order.
      If HasAnyNetworkedGens(Of NaturalGasGeneratorSpec, NaturalGasGenerator)(myNGGens) Then Return True
      If HasAnyNetworkedGens(Of PropaneGeneratorSpec, PropaneGenerator)(myPGens) Then Return True
      If HasAnyNetworkedGens(Of SolarGeneratorSpec, SolarGenerator)(mySGens) Then Return True
      If HasAnyNetworkedGens(Of WindGeneratorSpec, WindGenerator)(myWGens) Then Return True
      If HasAnyNetworkedGens(Of HydroGeneratorSpec, HydroGenerator)(myHGens) Then Return True

      'No networked generation
      Return False

    End Get
  End Property

  ''' <summary>
  ''' Returns true if this bus as any active/possible storage.
  ''' </summary>
  Public ReadOnly Property HasStorage As Boolean
    Get
      ' Only batteries count as storage; UPSs are not checked here.
      Return myBats.Count > 0
    End Get
  End Property

  ''' <summary>
  ''' Aggregates the load of all sources into one time series.
  ''' </summary>
  Public ReadOnly Property AggregatedFixedLoadProfile As Dictionary(Of Double, Double)
    Get
      ' Not cached, so the profile is rebuilt from all load sections on every read.
      Return ComputeAggregatedLoadProfile(LoadSections)
    End Get
  End Property ' AggregatedFixedLoadProfile as Dictionary(of double, double)

  ''' <summary>
  ''' Same aggregation as the untiered profile, but limited to the given tier, and also rebuilt on
  ''' every read.
  ''' </summary>
  Public ReadOnly Property AggregatedFixedLoadProfile(ofTier As LoadTier) As Dictionary(Of Double, Double)
    Get
      Return ComputeAggregatedLoadProfile(LoadSections, ofTier)
    End Get
  End Property ' AggregatedFixedLoadProfile(LoadTier) as Dictionary(of double, double)

  ''' <summary>
  ''' Computes the total load for the bus as an average power (avg kW), peak power (peak kW), and energy (kWh).
  ''' The measures are rounded to avoid rounding errors b/c of float-point math.
  ''' </summary>
  Public ReadOnly Property FixedLoadValues As Tuple(Of Double, Double, Double)
    Get
      'If we already have these loads, return the stored values (we have to assume that the loads haven't changed)
      If _lStatCache IsNot Nothing Then Return _lStatCache

      'Get the current load values and *store* the results
      _lStatCache = ComputeLoadStats(LoadSections)
      Return _lStatCache
    End Get
  End Property ' FixedLoadValues as Tuple(Of double, double, double)

  ''' <summary>
  ''' The tiered statistics are not cached; every read runs ComputeLoadStats again.
  ''' </summary>
  Public ReadOnly Property FixedLoadValues(ofTier As LoadTier) As Tuple(Of Double, Double, Double)
    Get
      Return ComputeLoadStats(LoadSections, ofTier)
    End Get
  End Property

  ''' <summary>
  ''' Returns true if we have a load section with the given tier.
  ''' </summary>
  Public ReadOnly Property HasLoadOfType(tier As LoadTier) As Boolean
    Get
      For Each ls As ILoadSection In myLoadSects
        ' One matching section is enough; with no load sections the loop is skipped and the result
        ' is False.
        If ls.HasLoadOfType(tier) Then Return True
      Next
      ' Reached when no section holds the tier, including when the bus has no load sections.
      Return False
    End Get
  End Property

#End Region ' Computations

#Region "ME Functionality"

  ''' <inheritdoc/>
  ''' <summary>
  ''' Busses are marked as empty when no equipment has been placed at them.
  ''' </summary>
  Public Overrides ReadOnly Property IsEmpty As Boolean
    Get
      ' Inverters and UPSs are not considered, so a bus holding only power electronics still
      ' reports as empty.
      Return Not HasGeneration AndAlso Not HasLoads AndAlso Not HasStorage
    End Get
  End Property ' IsEmpty as Boolean

#End Region ' ME Functionality

#Region "Entity Cloning Functionality"

  ''' <inheritdoc/>
  Public Overrides Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity
    ' copyUID is passed on to the copy constructor together with the target microgrid.
    Return New Bus(Me, forMG, copyUID)
  End Function ' Clone as IMicrogridEntity

  ''' <inheritdoc/>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
    ' Same as the microgrid overload, but no target microgrid is given.
    Return New Bus(Me, copyUID)
  End Function ' Clone as IEntity

#End Region ' Entity Cloning Functionality

#Region "Loggable Functionality"

  ''' <inheritdoc/>
  ''' <summary>
  ''' Places type-specific logEntries in [into].
  ''' </summary>
  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))

    'Get base entries
    MyBase.GetEntryPrototypes(into)

    'Get local entries
    into.AddRange(LOGENTMGR.AllPrototypes)

  End Sub ' GetEntryPrototypes

  ''' <inheritdoc/>
  Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))

    'Register the base entries
    Node.RegisterAllLogEntries(reg)

    'Register the local entries
    LOGENTMGR.RegisterAllEntries(Of String)(reg)

  End Sub ' RegisterAllLogEntries(reg)

#End Region ' Loggable Functionality

#Region "Verify Functionality"

  ''' <summary>
  ''' Makes sure that the priority of this bus is against the MG.
  ''' </summary>
  ''' <param name="errLog">Log to put messages to</param>
  ''' <returns>The log with any generated messages</returns>
  Public Overridable Function CheckPriority(Optional errLog As Log = Nothing) As Log
    ' The stored priority is tested by the same rule as a proposed one, so both paths report the
    ' same entry.
    Return TestPriority(_priority, errLog)
  End Function ' CheckPriority(errLog) as Log

  ''' <summary>
  ''' Makes sure that the given potential priority of this bus is non-negative.
  ''' </summary>
  ''' <param name="potential">The potential priority to check</param>
  ''' <param name="errLog">Log to put messages to</param>
  ''' <returns>The log with any generated messages</returns>
  Public Overridable Function TestPriority(potential As Integer, Optional errLog As Log = Nothing) As Log

    'Ensure the error log is ready
    ValidateLog(errLog)

    'Start checks
    If potential < 0 Then LOGENTMGR.AddEntryIf(ERRS.PRIORITY_LT_0, errLog, Me, Driver.LogEntryRegistry,
                                               {FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(myMicrogrid.GetTypeAndIDString())})

    ' Only a negative value adds an entry, so zero is accepted. The message arguments are the
    ' type-and-ID strings of the bus and its microgrid, each with the first character in upper
    ' case.
    Return errLog

  End Function ' TestPriority(potential, errLog) as Log

  ''' <summary>
  ''' Checks the usability of our member sources.
  ''' </summary>
  ''' <returns>A log with all the entries.</returns>
  Public Overridable Function CheckLoadSections(Optional errLog As Log = Nothing) As Log

    ' The first element of the returned value decides whether this call clears the path cache in
    ' the Finally block. When it is False, the cache is left in place on exit. myMicrogrid must be
    ' set before this line runs.
    Dim navCacheMgmt As Boolean = myMicrogrid.ResetPathCacheWithOptions(True).First
    'Iterate over all our load sets, checking and logging entries
    Try
      For Each ls As ILoadSection In myLoadSects

        'Skip water pumps
        If TypeOf ls Is WaterPump Then Continue For

        ' Water pumps were skipped above, so only the remaining sections add entries to errLog
        ' here.
        ls.VerifyUsability(errLog)
      Next
      Return errLog
    Finally
      ' Clears the cache only if the reset at the top of this call returned True, whether the loop
      ' ends normally or throws.
      If navCacheMgmt Then myMicrogrid.ClearPathCacheWithOptions()
    End Try

  End Function ' CheckLoadSections(errLog) as Log

  ''' <summary>
  ''' Checks the usability of our member sources.
  ''' </summary>
  ''' <returns>A log with all the entries.</returns>
  Public Overridable Function CheckDieselGenerators(Optional errLog As Log = Nothing) As Log
    ' Generator, storage and power-electronics lists all go through the same helper, which manages
    ' the path cache around the check.
    Return Me.CheckAssetListWithCacheMgmt(myDGens, errLog)
  End Function ' CheckDieselGenerators(errLog) as Log

  ''' <summary>
  ''' Checks the usability of our member sources.
  ''' </summary>
  ''' <returns>A log with all the entries.</returns>
  Public Overridable Function CheckNaturalGasGenerators(Optional errLog As Log = Nothing) As Log
    Return Me.CheckAssetListWithCacheMgmt(myNGGens, errLog)
  End Function ' CheckNaturalGasGenerators(errLog) as Log

  ''' <summary>
  ''' Checks the usability of our member sources.
  ''' </summary>
  ''' <returns>A log with all the entries.</returns>
  Public Overridable Function CheckPropaneGenerators(Optional errLog As Log = Nothing) As Log
    Return Me.CheckAssetListWithCacheMgmt(myPGens, errLog)
  End Function ' CheckPropaneGenerators(errLog) as Log

  ''' <summary>
  ''' Checks the usability of our member sources.
  ''' </summary>
  ''' <returns>A log with all the entries.</returns>
  Public Overridable Function CheckSolarGenerators(Optional errLog As Log = Nothing) As Log
    Return Me.CheckAssetListWithCacheMgmt(mySGens, errLog)
  End Function ' CheckSolarGenerators(errLog) as Log

  ''' <summary>
  ''' Checks the usability of our member sources.
  ''' </summary>
  ''' <returns>A log with all the entries.</returns>
  Public Overridable Function CheckWindGenerators(Optional errLog As Log = Nothing) As Log
    Return Me.CheckAssetListWithCacheMgmt(myWGens, errLog)
  End Function ' CheckWindGenerators(errLog) as Log

  ''' <summary>
  ''' Hydro generators are checked the same way as the other generator lists.
  ''' </summary>
  Public Overridable Function CheckHydroGenerators(Optional errLog As Log = Nothing) As Log
    Return Me.CheckAssetListWithCacheMgmt(myHGens, errLog)
  End Function ' CheckHydroGenerators(errLog) as Log

  ''' <summary>
  ''' Checks the usability of our member sources.
  ''' </summary>
  ''' <returns>A log with all the entries.</returns>
  Public Overridable Function CheckBatteries(Optional errLog As Log = Nothing) As Log
    Return Me.CheckAssetListWithCacheMgmt(myBats, errLog)
  End Function ' CheckBatteries(errLog) as Log

  ''' <summary>
  ''' Checks the usability of our member sources.
  ''' </summary>
  ''' <returns>A log with all the entries.</returns>
  Public Overridable Function CheckInverters(Optional errLog As Log = Nothing) As Log
    Return Me.CheckAssetListWithCacheMgmt(myInverters, errLog)
  End Function ' CheckInverters(errLog) as Log

  ''' <summary>
  ''' Checks the usability of our member sources.
  ''' </summary>
  ''' <returns>A log with all the entries.</returns>
  Public Overridable Function CheckUninterruptiblePowerSupplies(Optional errLog As Log = Nothing) As Log
    Return Me.CheckAssetListWithCacheMgmt(myUPSs, errLog)
  End Function ' CheckUninterruptiblePowerSupplies(errLog) as Log

  ''' <inheritdoc/>
  Public Overrides Function CheckIsOwned(Optional errLog As Log = Nothing) As Log

    'Ensure the error log is ready
    ValidateLog(errLog)

    'Check if this bus is in a complex option
    If Me.IsInComplexOption() Then
      ' A bus inside a complex option returns the log before the ownership part is reached.
      Return errLog
    End If

    'Check ownership
    If Me.Microgrid IsNot Nothing Then
      Me.Microgrid.Busses.ContainsKey(Me.GUID)
      Return errLog
    Else
      Return errLog
    End If

  End Function ' CheckIsOwned

  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log

    ' The whole verification runs under one cache reset. The nested checks below each get a flag
    ' from their own reset calls, and only the calls whose flag is True clear the cache when they
    ' exit.
    Dim navCacheMgmt As Boolean = myMicrogrid.ResetPathCacheWithOptions(True).First
    'Check in all local sources
    Try

      'Check parent 
      errLog = MyBase.VerifyUsability(errLog)

      'Check all local sources
      CheckLoadSections(errLog)
      ' These checks write into the same errLog and their return values are dropped. They rely on
      ' errLog already holding the log that the base call returned above.
      CheckDieselGenerators(errLog)
      CheckNaturalGasGenerators(errLog)
      CheckPropaneGenerators(errLog)
      CheckSolarGenerators(errLog)
      CheckWindGenerators(errLog)
      CheckHydroGenerators(errLog)
      CheckBatteries(errLog)
      CheckUninterruptiblePowerSupplies(errLog)
      ' The order of these calls sets the order of the entries in the log; inverters are checked
      ' after UPSs.
      CheckInverters(errLog)

      'Check the priorities on this asset
      CheckPriority(errLog)
    Finally
      If navCacheMgmt Then myMicrogrid.ClearPathCacheWithOptions()
    End Try

    Return errLog

  End Function ' VerifyUsability as Log

  ''' <inheritdoc/>
  Public Overridable Function CheckBusNotesForToDos(Optional toDoLog As Log = Nothing,
                                                    Optional ignoreCase As Boolean = True) As Log
    ' Covers only the notes on the bus itself; the notes of its assets are handled by the per-list
    ' checks below.
    Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks our LoadSections' notes for TODOs
  ''' </summary>
  ''' <returns>TODO log</returns>
  Public Overridable Function CheckLoadSectionNotesForToDos(Optional toDoLog As Log = Nothing,
                                                            Optional ignoreCase As Boolean = True) As Log
    Return myLoadSects.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks our DieselGenerators' notes for TODOs
  ''' </summary>
  ''' <returns>TODO log</returns>
  Public Overridable Function CheckDieselGeneratorNotesForToDos(Optional toDoLog As Log = Nothing,
                                                                Optional ignoreCase As Boolean = True) As Log
    Return myDGens.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Natural gas generators' notes are checked the same way as the other lists.
  ''' </summary>
  Public Overridable Function CheckNaturalGasGeneratorNotesForToDos(Optional toDoLog As Log = Nothing,
                                                                Optional ignoreCase As Boolean = True) As Log
    Return myNGGens.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks our Propane Generators' notes for TODOs
  ''' </summary>
  ''' <returns>TODO log</returns>
  Public Overridable Function CheckPropaneGeneratorNotesForToDos(Optional toDoLog As Log = Nothing,
                                                                Optional ignoreCase As Boolean = True) As Log
    Return myPGens.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks our SolarGenerators' notes for TODOs
  ''' </summary>
  ''' <returns>TODO log</returns>
  Public Overridable Function CheckSolarGeneratorNotesForToDos(Optional toDoLog As Log = Nothing,
                                                                Optional ignoreCase As Boolean = True) As Log
    Return mySGens.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks our WindGenerators' notes for TODOs
  ''' </summary>
  ''' <returns>TODO log</returns>
  Public Overridable Function CheckWindGeneratorNotesForToDos(Optional toDoLog As Log = Nothing,
                                                                Optional ignoreCase As Boolean = True) As Log
    Return myWGens.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Hydro generators' notes are checked the same way as the other lists.
  ''' </summary>
  Public Overridable Function CheckHydroGeneratorNotesForToDos(Optional toDoLog As Log = Nothing,
                                                                Optional ignoreCase As Boolean = True) As Log
    Return myHGens.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks our batteries' notes for TODOs
  ''' </summary>
  ''' <returns>TODO log</returns>
  Public Overridable Function CheckBatteryNotesForToDos(Optional toDoLog As Log = Nothing,
                                                                Optional ignoreCase As Boolean = True) As Log
    Return myBats.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks our inverters' notes for TODOs
  ''' </summary>
  ''' <returns>TODO log</returns>
  Public Overridable Function CheckInverterNotesForToDos(Optional toDoLog As Log = Nothing,
                                                                Optional ignoreCase As Boolean = True) As Log
    Return myInverters.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks our uninterruptible power supplies' notes for TODOs
  ''' </summary>
  ''' <returns>TODO log</returns>
  Public Overridable Function CheckUninteruptiblePowerSuppliesNotesForToDos(Optional toDoLog As Log = Nothing,
                                                                Optional ignoreCase As Boolean = True) As Log
    Return myUPSs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <inheritdoc/>
  Public Overrides Function CheckNotesForToDos(Optional toDoLog As Log = Nothing,
                                               Optional ignoreCase As Boolean = True) As Log

    'Check individual asset sources for TODO comments
    toDoLog = CheckLoadSectionNotesForToDos(toDoLog, ignoreCase)
    CheckDieselGeneratorNotesForToDos(toDoLog, ignoreCase)
    CheckNaturalGasGeneratorNotesForToDos(toDoLog, ignoreCase)
    CheckPropaneGeneratorNotesForToDos(toDoLog, ignoreCase)
    CheckWindGeneratorNotesForToDos(toDoLog, ignoreCase)
    CheckHydroGeneratorNotesForToDos(toDoLog, ignoreCase)
    CheckSolarGeneratorNotesForToDos(toDoLog, ignoreCase)
    CheckBatteryNotesForToDos(toDoLog, ignoreCase)
    CheckUninteruptiblePowerSuppliesNotesForToDos(toDoLog, ignoreCase)
    CheckInverterNotesForToDos(toDoLog, ignoreCase)

    'Check the base notes
    Return MyBase.CheckNotesForToDos(toDoLog, ignoreCase)

  End Function

#End Region

#Region "Priority Functionality"

  ''' <summary>
  ''' Returns -1 when the bus has no load sections. A section whose own maximum is -1 or lower never
  ''' raises the result.
  ''' </summary>
  Public ReadOnly Property MaxLoadTierPriority As Integer
    Get
      Dim max As Integer = -1
      For Each ls As ILoadSection In LoadSections
        Dim current As Integer = ls.MaxLoadTierPriority
        If current > max Then max = current
      Next
      Return max
    End Get
  End Property

  ''' <summary>
  ''' Returns Integer.MaxValue when there are no load sections, so callers must treat that value as
  ''' having no tier.
  ''' </summary>
  Public ReadOnly Property MinNonZeroTierPriority As Integer
    Get
      Dim min As Integer = Integer.MaxValue
      For Each ls As ILoadSection In myLoadSects
        Dim current As Integer = ls.MinNonZeroTierPriority
        If current < min Then min = current
      Next
      Return min
    End Get
  End Property


#End Region

#Region "Load Evaluation"

  ''' <summary>
  ''' Pass an existing set to merge paths across several buses. Duplicate paths collapse because the
  ''' target is a HashSet. The starting capacity of 3 only affects how the set is first allocated.
  ''' </summary>
  Public Function GatherAllStoredLoadPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)

    'Always get the into set
    If into Is Nothing Then into = New HashSet(Of String)(3)

    'Get all the load paths for all load sections
    For Each ls As ILoadSection In myLoadSects
      ls.GatherAllStoredLoadPaths(into)
    Next

    'Return the set
    Return into

  End Function

  Public Function GatherAllStoredSolarPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)

    'Always get the into set
    If into Is Nothing Then into = New HashSet(Of String)(3)

    'Get all the stored paths for all solar resources
    For Each sg As SolarGenerator In mySGens
      ' A generator with no solar resource is skipped by the null-conditional call and adds no
      ' paths.
      sg.SolarResource?.GatherAllStoredLoadPaths(into)
    Next

    'Return the set
    Return into

  End Function

  Public Function GatherAllStoredWindPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)

    'Always get the into set
    If into Is Nothing Then into = New HashSet(Of String)(3)

    'Get all the stored paths for all wind resources
    For Each wg As WindGenerator In myWGens
      ' A generator with no wind resource is skipped and adds no paths.
      wg.WindResource?.GatherAllStoredLoadPaths(into)
    Next

    'Return the set
    Return into

  End Function

  Public Function GatherAllStoredHydroPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)

    'Always get the into set
    If into Is Nothing Then into = New HashSet(Of String)(3)

    'Get all the stored paths for all hydro resources
    For Each hg As HydroGenerator In myHGens
      ' A generator with no hydro resource is skipped and adds no paths.
      hg.HydroResource?.GatherAllStoredLoadPaths(into)
    Next

    'Return the set
    Return into

  End Function

#End Region

End Class ' Bus
