'*******************************************************************************************************
'  Specifications/FossilGeneratorSpec.vb
'
'      Defines characteristics of a fossil-powered generator that are needed for simulations.  All 
'           fossil generators simulated using interpolation of the key operating parameters.  The 
'           efficiencies and fuel utilization values (fraction of fuel to move between 0% and 100%
'           of capacity) must have values defined for what they will be at each quartile of operation.
'           These values are then interpolated linearly at run time depending upon the operating level.
'           By forcing the generator to operate in quartiles, the load increase/decrease rates can be
'           maintained appropriately on a quartile basis.  Otherwise, the changes in efficiency and 
'           fuel use could cause the generator to not be able to track the load vs maintaining the
'           ramp rates.  Therefore, quartiles provide a sufficiently accurate approximation (and the data
'           is generally only available in those quarters.
'
'       Events: 
'               ChangingEfficiencyValue
'               ChangingFuelUtilizationValue
'***************************************************************************************************


Imports Common.Collections
Imports Common.Databinding
Imports Common.Distributions
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Defines characteristics of a fossil-powered generator that are needed for simulations.  All 
''' fossil generators simulated using interpolation of the key operating parameters.  The 
''' <see cref="EfficiencyValues">efficiencies</see> and <see cref="FuelUseValues">fuel utilization values</see> (fraction of fuel to move between 0% and 100% of capacity)
''' must have values defined for what they will be at each quartile of operation.  These values are then interpolated
''' linearly at run time depending upon the operating level.  
''' </summary>
<TypeName("fossil generator specification")>
Public MustInherit Class FossilGeneratorSpec
    Inherits GeneratorSpec

    'NOTE: Must add changed events to Difference function and Equals functions 

#Region "Events"

    ''' <summary>
    ''' Event that fires before a efficiency value in this <see cref="FossilGeneratorSpec"/> is changed.
    ''' </summary>
    ''' <remarks>Implements a <see cref="ReasonedCancelEventArgs">cancellable</see> event.</remarks>
    Public Event ChangingEfficiencyValue As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyingListValueEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires after a efficiency value in this <see cref="FossilGeneratorSpec"/> is changed.
    ''' </summary>
    Public Event AfterChangingEfficiencyValue As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyingListValueEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires after a efficiency value in this <see cref="FossilGeneratorSpec"/> has 
    ''' been changed.  All external listeners should listen to this event instead of the
    ''' <see cref="EfficiencyValues"/> INotifyPropertyChanged event (unless special filtering is
    ''' desired).
    ''' </summary>
    Public Event ChangedEfficiencyValue As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifiedListValueWithUndoEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires if a attempt to change a efficiency value in this <see cref="FossilGeneratorSpec"/> is canceled.
    ''' </summary>
    Public Event ChangeEfficiencyValueCanceled As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyListValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires before a fuel utilization value in this <see cref="FossilGeneratorSpec"/> is changed.
    ''' </summary>
    ''' <remarks>Implements a <see cref="ReasonedCancelEventArgs">cancellable</see> event.</remarks>
    Public Event ChangingFuelUtilizationValue As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyingListValueEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires after a fuel utilization value in this <see cref="FossilGeneratorSpec"/> is changed.
    ''' </summary>
    Public Event AfterChangingFuelUtilizationValue As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyingListValueEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires after a fuel utilization value in this <see cref="FossilGeneratorSpec"/> has 
    ''' been changed.  All external listeners should listen to this event instead of the
    ''' <see cref="FuelUseValues"/> INotifyPropertyChanged event (unless special filtering is
    ''' desired).
    ''' </summary>
    Public Event ChangedFuelUtilizationValue As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifiedListValueWithUndoEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires if a attempt to change a fuel utilization value in this <see cref="FossilGeneratorSpec"/> is canceled.
    ''' </summary>
    Public Event ChangeFuelUtilizationValueCanceled As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyListValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires before the <see cref="StartupTime"/> is changed.
    ''' </summary>
    ''' <remarks>Implements a <see cref="ReasonedCancelEventArgs">cancellable</see> event.</remarks>
    Public Event ChangingStartupTime As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires after the <see cref="StartupTime"/> value is changed.
    ''' </summary>
    Public Event AfterChangingStartupTime As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires after the <see cref="StartupTime"/> has been changed.  All external 
    ''' listeners should listen to this event instead of the
    ''' <see cref="StartupTime"/> INotifyPropertyChanged event (unless special filtering is
    ''' desired).
    ''' </summary>
    Public Event ChangedStartupTime As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifiedValueWithUndoEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires if a attempt to change the <see cref="StartupTime"/> is canceled.
    ''' </summary>
    Public Event ChangeStartupTimeCanceled As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires before a startup probability value is added to the <see cref="StartProbabilities"/> list.
    ''' </summary>
    ''' <remarks>Implements a <see cref="ReasonedCancelEventArgs">cancellable</see> event.</remarks>
    Public Event AddingStartProbability As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyingListEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires after a startup probability value has been added to the <see cref="StartProbabilities"/> list.
    ''' </summary>
    Public Event AfterAddingStartProbability As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyingListEventArgs(Of Double))
    ''' <summary>
    ''' Event that fires after a startup probability value is added to the <see cref="StartProbabilities"/> list.  All external listeners 
    ''' should listen to this event instead of the
    ''' <see cref="StartProbabilities"/> INotifyCollectionChanged event (unless special filtering is
    ''' desired).
    ''' </summary>
    Public Event AddedStartProbability As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifiedListWithUndoEventArgs(Of Double))
    ''' <summary>
    ''' Event raised when adding a startup probability to the <see cref="StartProbabilities"/> list is canceled.
    ''' </summary>
    Public Event AddStartProbabilityCanceled As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyListCanceledEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires before a startup probability value is removed from the <see cref="StartProbabilities"/> list.
    ''' </summary>
    ''' <remarks>Implements a <see cref="ReasonedCancelEventArgs">cancellable</see> event.</remarks>
    Public Event RemovingStartProbability As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyingListEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires after a startup probability value has been removed to the <see cref="StartProbabilities"/> list.
    ''' </summary>
    Public Event AfterRemovingStartProbability As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyingListEventArgs(Of Double))
    ''' <summary>
    ''' Event that fires after a startup probability value is removed from the <see cref="StartProbabilities"/> list.  All external  
    ''' listeners should listen to this event instead of the
    ''' <see cref="StartProbabilities"/> INotifyCollectionChanged event (unless special filtering is
    ''' desired).
    ''' </summary>
    Public Event RemovedStartProbability As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifiedListWithUndoEventArgs(Of Double))
    ''' <summary>
    ''' Event raised when removing a startup probability from the <see cref="StartProbabilities"/> list is canceled.
    ''' </summary>
    Public Event RemoveStartProbabilityCanceled As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyListCanceledEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires before a startup probability value is changed.
    ''' </summary>
    ''' <remarks>Implements a <see cref="ReasonedCancelEventArgs">cancellable</see> event.</remarks>
    Public Event ChangingStartProbability As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyingListValueEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires after a startup probability value has been changed.
    ''' </summary>
    Public Event AfterChangingStartProbability As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyingListValueEventArgs(Of Double))
    ''' <summary>
    ''' Event that fires after a startup probability value has been changed in the <see cref="StartProbabilities"/> list.  All external  
    ''' listeners should listen to this event instead of the
    ''' <see cref="StartProbabilities"/> INotifyCollectionChanged event (unless special filtering is
    ''' desired).
    ''' </summary>
    Public Event ChangedStartProbability As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifiedListValueWithUndoEventArgs(Of Double))
    ''' <summary>
    ''' Event raised when changing a startup probability value in the <see cref="StartProbabilities"/> list is canceled.
    ''' </summary>
    Public Event ChangeStartProbabilityCanceled As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyListValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires before a startup probability value in the <see cref="StartProbabilities"/> list is moved to a new index.
    ''' </summary>
    ''' <remarks>Implements a <see cref="ReasonedCancelEventArgs">cancellable</see> event.</remarks>
    Public Event MovingStartProbability As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, MovingListItemEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires after a startup probability value in the <see cref="StartProbabilities"/> list has been moved to a new index.
    ''' </summary>
    Public Event AfterMovingStartProbability As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, MovingListItemEventArgs(Of Double))
    ''' <summary>
    ''' Event that fires after a startup probability value in the <see cref="StartProbabilities"/> list is moved.  All external  
    ''' listeners should listen to this event instead of the
    ''' <see cref="StartProbabilities"/> INotifyCollectionChanged event (unless special filtering is
    ''' desired).
    ''' </summary>
    Public Event MovedStartProbability As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, MovedListItemWithUndoEventArgs(Of Double))
    ''' <summary>
    ''' Event raised when moving a startup probability value in the <see cref="StartProbabilities"/> list is canceled.
    ''' </summary>
    Public Event MoveStartProbabilityCanceled As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, MoveListItemCanceledEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires before the <see cref="StartFailureMTTR"/> distribution is changed.
    ''' </summary>
    ''' <remarks>Implements a <see cref="ReasonedCancelEventArgs">cancellable</see> event.</remarks>
    Public Event ChangingStartFailureMTTR As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyingValueEventArgs(Of IDistribution))

    ''' <summary>
    ''' Event that fires after the <see cref="StartFailureMTTR"/> distribution is changed.
    ''' </summary>
    Public Event AfterChangingStartFailureMTTR As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyingValueEventArgs(Of IDistribution))

    ''' <summary>
    ''' Event that fires after the <see cref="StartFailureMTTR"/> distribution has been changed. 
    ''' All external
    ''' listeners should listen to this event instead of the
    ''' <see cref="StartFailureMTTR"/> INotifyPropertyChanged event (unless special filtering is
    ''' desired).
    ''' </summary>
    Public Event ChangedStartFailureMTTR As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifiedValueWithUndoEventArgs(Of IDistribution))

    ''' <summary>
    ''' Event that fires if a attempt to change the <see cref="StartFailureMTTR"/> distribution is canceled.
    ''' </summary>
    Public Event ChangeStartFailureMTTRCanceled As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyValueCanceledEventArgs(Of IDistribution))

    ''' <summary>
    ''' Event that fires before the <see cref="RecoverableHeatRate"/> is changed.
    ''' </summary>
    ''' <remarks>Implements a <see cref="ReasonedCancelEventArgs">cancellable</see> event.</remarks>
    Public Event ChangingRecoverableHeatRate As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires after the <see cref="RecoverableHeatRate"/> value is changed.
    ''' </summary>
    Public Event AfterChangingRecoverableHeatRate As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires after the <see cref="RecoverableHeatRate"/> has been changed.  All external 
    ''' listeners should listen to this event instead of the
    ''' <see cref="RecoverableHeatRate"/> INotifyPropertyChanged event (unless special filtering is
    ''' desired).
    ''' </summary>
    Public Event ChangedRecoverableHeatRate As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifiedValueWithUndoEventArgs(Of Double))

    ''' <summary>
    ''' Event that fires if a attempt to change the <see cref="RecoverableHeatRate"/> is canceled.
    ''' </summary>
    Public Event ChangeRecoverableHeatRateCanceled As Common.Events.UtilFuncs.EventHandler(Of FossilGeneratorSpec, ModifyValueCanceledEventArgs(Of Double))

#End Region  'Events

#Region "Fields"

    ''' <summary>
    ''' Assigned once in the shared constructor, before any check can log through it.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer)

    ''' <summary>
    ''' Type.EmptyTypes selects the parameterless property. A plain GetProperty(name) would find
    ''' both it and the indexed overload that takes an undo pack, and would throw
    ''' AmbiguousMatchException. The same holds for the two lookups below.
    ''' </summary>
    Private Shared ReadOnly START_DELAY_PROP As Reflection.PropertyInfo =
        GetType(FossilGeneratorSpec).GetProperty(STRT_TIME_TAG, Type.EmptyTypes)
    Private Shared ReadOnly HEAT_RATE_PROP As Reflection.PropertyInfo =
        GetType(FossilGeneratorSpec).GetProperty(REC_HEAT_RATE_TAG, Type.EmptyTypes)
    Private Shared ReadOnly STRT_FAIL_MTTR_PROP As Reflection.PropertyInfo =
        GetType(FossilGeneratorSpec).GetProperty(STRT_FAIL_MTTR_TAG, Type.EmptyTypes)

    ''' <summary>
    ''' Each tag is both a property name and an archive key. The reflection lookups above,
    ''' UtilFuncs.GetDisplayValue and Serialize/Deserialize all use it, so renaming a tag or its
    ''' property breaks those lookups and the reading of files already written.
    ''' </summary>
    Private Const STRT_TIME_TAG As String = "StartupTime"
    Private Const STRT_FAIL_MTTR_TAG As String = "StartFailureMTTR"
    Private Const EFF_VALS_TAG As String = "EfficiencyValues"
    Private Const FUEL_USE_VALS_TAG As String = "FuelUseValues"
    Private Const STRT_PROBS_TAG As String = "StartProbabilities"
    Private Const REC_HEAT_RATE_TAG As String = "RecoverableHeatRate"

    ''' <summary>
    ''' List for all second-by-second efficiency values.  
    ''' </summary>
    Private WithEvents myEffPerfVals As ObservableBindingListWithUndo(Of Double)

    ''' <summary>
    ''' List for all second-by-second fuel use values.  
    ''' </summary>
    Private WithEvents myFuelUsePerfVals As ObservableBindingListWithUndo(Of Double)

    ''' <summary>
    ''' Hold values for random starts.  The index in this list represents the attempt number that was successful.
    ''' </summary>
    ''' <remarks>For example, if the list contained values (a, b, c, d) then it means the 
    ''' the probability of only 1 attempt was "a", 2 attempts was "b", etc.  The next higher
    ''' value after the end of the list is assumed to be 0.</remarks>
    Private WithEvents myStartProbs As ObservableBindingListWithUndo(Of Double)

    Private _startMTTRDist As IDistribution
    Private _startupTime As Double

    Private _recHeatRate As Double 'recoverable heat rate (kW heat/kW electrical)

    ''' <summary>
    ''' ERRS values are the Integer keys of LOGENTMGR's prototypes. Each needs a prototype in
    ''' the shared constructor, and changing a number changes the key its entry is registered
    ''' under.
    ''' </summary>
    Private Enum ERRS As Integer
        INVALID_EFF_VAL = 0
        NEGATIVE_FUEL_USE_VAL = 1
        NEGATIVE_START_DELAY = 2
        NEGATIVE_HEAT_RATE = 3
        INVALID_START_PROB = 4
        NO_START_PROBS = 5
        NO_STRT_FAIL_MTTR = 6
    End Enum

#End Region 'Fields

#Region "Properties"

    ''' <summary>
    ''' The type name for this <see cref="FossilGeneratorSpec"/>.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of FossilGeneratorSpec)(Me, "Name")
        End Get
    End Property

    Public Overrides Sub GetEntryPrototypes(into As List(Of Common.Logging.LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' Base prototypes come first, followed by this class's own.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Registers all the log entry prototypes for log entries that could be
    ''' made by instances of this class with <paramref name="reg"/>.
    ''' </summary>
    ''' <param name="reg"></param>
    Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        ' Shadows hides the base method, so the base registration is made explicitly here
        ' before this class's entries.
        GeneratorSpec.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' Copies all performance values for this <see cref="FossilGeneratorSpec"/> from 
    ''' <paramref name="from"/> into this <see cref="FossilGeneratorSpec"/>.
    ''' </summary>
    ''' <param name="from">
    ''' The <see cref="FossilGeneratorSpec"/> from which to copy all performance values into this 
    ''' <see cref="FossilGeneratorSpec"/>.  May be this <see cref="FossilGeneratorSpec"/> in which
    ''' case no changes or undos occur.
    ''' </param>
    ''' <param name="undos">
    ''' The <see cref="IUndoPack"/> into which all undoables should be added.  May be nothing.
    ''' </param>
    ''' <exception cref="System.ArgumentNullException">
    ''' Thrown if <paramref name="from"/> is nothing.
    ''' </exception>
    Public Sub TakeAllPerformanceValues(from As FossilGeneratorSpec, Optional undos As IUndoPack = Nothing)
        ' With no pack given, one is created here so the fuel use and efficiency copies undo
        ' together. Fuel use values are copied before efficiency values.
        If undos Is Nothing Then undos = New UndoPack("Copy all efficiency values from " & from.StringID & " to " & Me.StringID)
        TakeFuelUseValues(from, undos)
        TakeEfficiencyValues(from, undos)
    End Sub

    ''' <summary>
    ''' Copies all fuel use values for this <see cref="FossilGeneratorSpec"/> from 
    ''' <paramref name="from"/> into this <see cref="FossilGeneratorSpec"/>.
    ''' </summary>
    ''' <param name="from">
    ''' The <see cref="FossilGeneratorSpec"/> from which to copy all fuel use values into this 
    ''' <see cref="FossilGeneratorSpec"/>.  May be this <see cref="FossilGeneratorSpec"/> in which
    ''' case no changes or undos occur.
    ''' </param>
    ''' <param name="undos">
    ''' The <see cref="IUndoPack"/> into which all undoables should be added.  May be nothing.
    ''' </param>
    ''' <exception cref="System.ArgumentNullException">
    ''' Thrown if <paramref name="from"/> is nothing.
    ''' </exception>
    Public Sub TakeFuelUseValues(from As FossilGeneratorSpec, Optional undos As IUndoPack = Nothing)
        If undos Is Nothing Then undos = New UndoPack("Copy all fuel use values from " & from.StringID & " to " & Me.StringID)
        Dim fuv = from.FuelUseValues
        ' The target list must be at least as long as the source, because it cannot grow. Each
        ' write is validated and can be cancelled.
        For i = 0 To fuv.Count - 1
            Me.FuelUseValues.Item(i, undos) = fuv(i)
        Next
    End Sub

    ''' <summary>
    ''' Copies all efficiency values for this <see cref="FossilGeneratorSpec"/> from 
    ''' <paramref name="from"/> into this <see cref="FossilGeneratorSpec"/>.
    ''' </summary>
    ''' <param name="from">
    ''' The <see cref="FossilGeneratorSpec"/> from which to copy all efficiency values into this 
    ''' <see cref="FossilGeneratorSpec"/>.  May be this <see cref="FossilGeneratorSpec"/> in which
    ''' case no changes or undos occur.
    ''' </param>
    ''' <param name="undos">
    ''' The <see cref="IUndoPack"/> into which all undoables should be added.  May be nothing.
    ''' </param>
    ''' <exception cref="System.ArgumentNullException">
    ''' Thrown if <paramref name="from"/> is nothing.
    ''' </exception>
    Public Sub TakeEfficiencyValues(from As FossilGeneratorSpec, Optional undos As IUndoPack = Nothing)
        If undos Is Nothing Then undos = New UndoPack("Copy all efficiency values from " & from.StringID & " to " & Me.StringID)
        Dim fuv = from.EfficiencyValues
        For i = 0 To fuv.Count - 1
            Me.EfficiencyValues.Item(i, undos) = fuv(i)
        Next
    End Sub

    ''' <summary>
    ''' Copies all start probability values for this <see cref="FossilGeneratorSpec"/> from 
    ''' <paramref name="from"/> into this <see cref="FossilGeneratorSpec"/>.
    ''' </summary>
    ''' <param name="from">
    ''' The <see cref="FossilGeneratorSpec"/> from which to copy all start probability values into this 
    ''' <see cref="FossilGeneratorSpec"/>.  May be this <see cref="FossilGeneratorSpec"/> in which
    ''' case no changes or undos occur.
    ''' </param>
    ''' <param name="undos">
    ''' The <see cref="IUndoPack"/> into which all undoables should be added.  May be nothing.
    ''' </param>
    ''' <exception cref="System.ArgumentNullException">
    ''' Thrown if <paramref name="from"/> is nothing.
    ''' </exception>
    Public Sub TakeStartProbabilities(from As FossilGeneratorSpec, Optional undos As IUndoPack = Nothing)
        If undos Is Nothing Then undos = New UndoPack("Copy all start probability values from " & from.StringID & " to " & Me.StringID)
        ' Start probabilities can differ in count, so the list is emptied and rebuilt rather
        ' than written by index.
        StartProbabilities.Clear(undos)
        For Each p As Double In from.StartProbabilities
            StartProbabilities.Add(p, undos)
        Next
    End Sub

    ''' <summary>
    ''' Resets all the performance values for this <see cref="FossilGeneratorSpec"/> to their
    ''' default values.
    ''' </summary>
    ''' <param name="undos">
    ''' May be nothing.  The undo pack to which to add undo operations or null to perform 
    ''' all operations inside a single undo pack.
    ''' </param>
    Public Sub ResetPerformanceValuesToDefault(Optional undos As IUndoPack = Nothing)
        If undos Is Nothing Then undos = New UndoPack("Change fuel use and efficiency values of " & GetTypeAndIDString() & " to default values.")
        ResetFuelUseValuesToDefault(undos)
        ResetEfficiencyValuesToDefault(undos)
    End Sub

    ''' <summary>
    ''' Resets all the fuel use values for this <see cref="FossilGeneratorSpec"/> to their
    ''' default values.
    ''' </summary>
    ''' <param name="undos">
    ''' May be nothing.  The undo pack to which to add undo operations or null to perform 
    ''' all operations inside a single undo pack.
    ''' </param>
    Public Sub ResetFuelUseValuesToDefault(Optional undos As IUndoPack = Nothing)
        If undos Is Nothing Then undos = New UndoPack("Change fuel use values of " & GetTypeAndIDString() & " to default values.")
        Dim vals = Me.DefaultFuelUseValues
        For i = 0 To vals.Length - 1
            ' Only entries that differ are written, so a spec already at its defaults gets no
            ' events and no undo entries.
            If Me.FuelUseValues(i) <> vals(i) Then Me.FuelUseValues.Item(i, undos) = vals(i)
        Next
    End Sub

    ''' <summary>
    ''' Resets all the efficiency values for this <see cref="FossilGeneratorSpec"/> to their
    ''' default values.
    ''' </summary>
    ''' <param name="undos">
    ''' May be nothing.  The undo pack to which to add undo operations or null to perform 
    ''' all operations inside a single undo pack.
    ''' </param>
    Public Sub ResetEfficiencyValuesToDefault(Optional undos As IUndoPack = Nothing)
        If undos Is Nothing Then undos = New UndoPack("Change efficiency values of " & GetTypeAndIDString() & " to default values.")
        Dim vals = Me.DefaultEfficiencyValues
        For i = 0 To vals.Length - 1
            If Me.EfficiencyValues(i) <> vals(i) Then Me.EfficiencyValues.Item(i, undos) = vals(i)
        Next
    End Sub

    Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry)
        MyBase.LoadPropertyEntries(pe)
        ' The "p" format shows 0.15 as a percentage.
        pe.AddSubProperty("Recoverable Heat Rate", RecoverableHeatRate.ToString("p"),
                          propStyle:=PropertyEntry.PCT2_STYLE)
        pe.AddSubProperty("Efficiency Values",
                          UtilFuncs.FormatListToReadonlyStringList(EfficiencyValues, "0.##%"))
        pe.AddSubProperty("Fuel Use Values",
                          UtilFuncs.FormatListToReadonlyStringList(FuelUseValues, "0.00"))

        If Me.StartFailureMTTR IsNot Nothing Then
            pe.AddSubProperty("Start Failure MTTR", StartFailureMTTR.ToString())
        Else
            pe.AddSubProperty("Start Failure MTTR", String.Empty)
        End If

        pe.AddSubProperty("Start Probabilities",
                          UtilFuncs.FormatListToReadonlyStringList(StartProbabilities, "0.##%"))
        ' The value is stored in hours and shown in seconds: 10 / 3600 h times 3600 displays
        ' as 10 s.
        pe.AddSubProperty("Start Up Time", StartupTime * 3600,   'convert hr to sec
                          propStyle:=PropertyEntry.SECONDS_STYLE)
    End Sub

    ''' <summary>
    ''' Get a list of all second-by-second efficiency values for the fossil generator.  The index
    ''' in the list represents the performance point and the value at that index is the efficiency
    ''' when the unit is operating at that performance level.
    ''' </summary>
    Public ReadOnly Property EfficiencyValues As IListWithUndo(Of Double)
        Get
            Return Me.myEffPerfVals
        End Get
    End Property

    ''' <summary>
    ''' Get a list of all second-by-second fuel utilization values for the fossil generator.  
    ''' The actual fuel use per second is found by dividing this value with the efficiency.
    ''' </summary>
    Public ReadOnly Property FuelUseValues As IListWithUndo(Of Double)
        Get
            Return myFuelUsePerfVals
        End Get
    End Property

    ''' <summary>
    ''' <see cref="Common.Collections.IReadOnlyList(Of T)">List</see>Returns a list atempts where the value at each index is the probability that 
    ''' the generator will successfully start on that attempt given it has 
    ''' failed to start on all previous attempts.  A list with values (a, b, c)
    ''' indicates that the probability of starting on the 1st attempt is "a",
    ''' on the second attempt is "b", on the third attempt is "c" given >1 start 
    ''' attempt was made.
    ''' </summary>
    ''' <remarks>The returned list is of type IListWithUndo and therefore
    ''' supports all the methods of List plus supports undoing of modifications.</remarks>
    Public ReadOnly Property StartProbabilities As IListWithUndo(Of Double)
        Get
            Return myStartProbs
        End Get
    End Property

    ''' <summary>
    ''' Get the cumulative distribution function that governs how long a startup failure takes 
    ''' to repair (measured in hours).
    ''' </summary>
    <EventAffiliatedValue()>
    Public Property StartFailureMTTR As IDistribution
        Get
            Return Me._startMTTRDist
        End Get
        Set(value As IDistribution)
            ' A plain assignment goes through the undoable overload with a fresh unnamed pack,
            ' so the same cancellable events and validation run.
            Me.StartFailureMTTR(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property StartFailureMTTR(undos As IUndoPack) As IDistribution
        Set(value As IDistribution)
            ' The Changing event passed here is what lets me_ChangingStartFailureMTTR reject
            ' custom distributions before the field changes.
            MyBase.UndoManager.ExecuteUndoablePropertyChange(Of FossilGeneratorSpec, IDistribution)(
                Me, STRT_FAIL_MTTR_TAG, Me._startMTTRDist, value,
                Me.ChangingStartFailureMTTREvent, Me.AfterChangingStartFailureMTTREvent, Me.ChangedStartFailureMTTREvent, Me.ChangeStartFailureMTTRCanceledEvent,
                AddressOf MyBase.RaisePropertyChanged, STRT_FAIL_MTTR_PROP, "startup failure MTTR change", Common.Entities.UtilFuncs.BuildChangeDescription(Of IDistribution)("startup failure MTTR", Me, _startMTTRDist, value),
                undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Tests whether this <see cref="FossilGeneratorSpec"/> has a usable (even if it doesn't 
    ''' match the minimum capacity requirement for operation) efficiency values.  
    ''' </summary>
    ''' <param name="errLog">
    ''' May be nothing.  An <see cref="Log"/> into which errors encountered while checking for
    ''' usability are entered.  If nothing, a temporary log will be used to capture errors.
    ''' </param>
    ''' <returns><paramref name="errLog"/></returns>
    ''' <remarks>Errors where any values are negative or exceed 100% will be reported to 
    ''' <paramref name="errLog"/>.</remarks>
    Public Overridable Function CheckEfficiencyValues(Optional errLog As Log = Nothing) As Log
        ' ValidateLog must come first, because errLog may arrive as Nothing and is read right
        ' after.
        ValidateLog(errLog)
        ' A spec for which IsNull() is true is not validated, and the log is returned
        ' untouched.
        If IsNull() Then Return errLog
        ' The count is taken on entry, so a log that already holds entries is still checked.
        ' The loop stops at the first value that adds an entry, so each list reports at most
        ' one bad value.
        Dim logCnt = errLog.Count
        For Each v In myEffPerfVals
            TestEfficiencyValue(v, errLog)
            If errLog.Count <> logCnt Then Exit For
        Next
        Return errLog
    End Function

    ''' <summary>
    ''' Verifies that the <paramref name="potential"/> efficiency value for 
    ''' the component is valid and may be used for a simulation.
    ''' </summary>
    ''' <param name="potential">
    ''' The <see cref="Double"/> value to test as a possible component efficiency value.  Must
    ''' be between 0 (0%) and 1 (100%) inclusive.
    ''' </param>
    ''' <param name="errLog">
    ''' May be nothing.  Specifies the <see cref="Log"/> into which error messages should be 
    ''' recorded.  If nothing is passed, a temporary log may be created to examine if errors
    ''' were encountered during the test.
    ''' </param>
    ''' <returns><paramref name="errLog"/></returns>
    ''' <remarks>Any errors message will be recorded in <paramref name="errLog"/>.</remarks>
    Public Overridable Function TestEfficiencyValue(potential As Double,
                                                       Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If Me.IsNull() Then Return errLog

        ' Both ends are inclusive, so 0 and 1 are valid.
        If potential < 0 OrElse potential > 1 Then
            LOGENTMGR.AddEntryIf(
                ERRS.INVALID_EFF_VAL, errLog, Me, Driver.LogEntryRegistry,
                Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Tests whether this <see cref="FossilGeneratorSpec"/> has a usable (even if it doesn't 
    ''' match the minimum capacity requirement for operation) fuel use values.  
    ''' </summary>
    ''' <param name="errLog">
    ''' May be nothing.  An <see cref="Log"/> into which errors encountered while checking for
    ''' usability are entered.  If nothing, a temporary log will be used to capture errors.
    ''' </param>
    ''' <returns><paramref name="errLog"/></returns>
    ''' <remarks>Errors where any values are negative will be reported to 
    ''' <paramref name="errLog"/>.</remarks>
    Public Overridable Function CheckFuelUseValues(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If IsNull() Then Return errLog
        ' Fuel use values follow the same first-error rule as efficiency values.
        Dim logCnt = errLog.Count
        For Each v In myFuelUsePerfVals
            TestFuelUseValue(v, errLog)
            If errLog.Count <> logCnt Then Exit For
        Next
        Return errLog
    End Function

    ''' <summary>
    ''' Verifies that the <paramref name="potential"/> fuel utilization value for 
    ''' the component is valid and may be used for a simulation.
    ''' </summary>
    ''' <param name="potential">
    ''' The <see cref="Double"/> value to test as a possible fuel use value.  Must
    ''' be non-negative.
    ''' </param>
    ''' <param name="errLog">
    ''' May be nothing.  Specifies the <see cref="Log"/> into which error messages should be 
    ''' recorded.  If nothing is passed, a temporary log may be created to examine if errors
    ''' were encountered during the test.
    ''' </param>
    ''' <returns><paramref name="errLog"/></returns>
    ''' <remarks>Any errors message will be recorded in <paramref name="errLog"/>.</remarks>
    Public Overridable Function TestFuelUseValue(potential As Double, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If Me.IsNull() Then Return errLog

        ' Zero is accepted; only negative values are reported.
        If potential < 0 Then
            LOGENTMGR.AddEntryIf(
                ERRS.NEGATIVE_FUEL_USE_VAL, errLog, Me, Driver.LogEntryRegistry,
                Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))
        End If

        Return errLog
    End Function


    ''' <summary>
    ''' Get whether this generator spec can fail to start.  
    ''' </summary>
    ''' <remarks>This is true iff 
    ''' there are start probabilities defined and the probability of the first start attempt success
    ''' is less than 100%.</remarks>
    Public ReadOnly Property CanFailToStart As Boolean
        Get
            ' An empty list, or a first attempt of exactly 1, means the spec cannot fail.
            ' Later entries are not consulted, so (1, 0.5) still cannot fail.
            Return Me.myStartProbs.Count > 0 AndAlso Me.myStartProbs(0) < 1
        End Get
    End Property

    ''' <summary>
    ''' Tests whether this <see cref="FossilGeneratorSpec"/> has at least 1 start probability 
    ''' value entered into it.  
    ''' </summary>
    ''' <param name="errLog">
    ''' May be nothing.  An <see cref="Log"/> into which errors encountered while checking for
    ''' usability are entered.  If nothing, a temporary log will be used to capture errors.
    ''' </param>
    ''' <returns><paramref name="errLog"/></returns>
    ''' <remarks>Missing values for the start probabilities error is entered into 
    ''' <paramref name="errLog"/>.</remarks>
    Public Overridable Function CheckHasStartProbabilities(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If IsNull() Then Return errLog
        If myStartProbs.Count = 0 Then
            LOGENTMGR.AddEntryIf(
                ERRS.NO_START_PROBS, errLog, Me, Driver.LogEntryRegistry,
                Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Tests whether this <see cref="FossilGeneratorSpec"/> has a usable (even if it doesn't 
    ''' match the minimum capacity requirement for operation) start probability values.  
    ''' </summary>
    ''' <param name="errLog">
    ''' May be nothing.  An <see cref="Log"/> into which errors encountered while checking for
    ''' usability are entered.  If nothing, a temporary log will be used to capture errors.
    ''' </param>
    ''' <returns><paramref name="errLog"/></returns>
    ''' <remarks>Errors where any values are negative or exceed 100% will be reported to 
    ''' <paramref name="errLog"/>.</remarks>
    Public Overridable Function CheckStartProbabilities(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If IsNull() Then Return errLog
        ' Start probabilities follow the same first-error rule. An empty list passes here and
        ' is caught by CheckHasStartProbabilities.
        Dim logCnt = errLog.Count
        For Each v In myStartProbs
            TestStartProbability(v, errLog)
            If errLog.Count <> logCnt Then Exit For
        Next
        Return errLog
    End Function

    ''' <summary>
    ''' Verifies that the <paramref name="potential"/> start probability value for 
    ''' the component is valid and may be used for a simulation.
    ''' </summary>
    ''' <param name="potential">
    ''' The <see cref="Double"/> value to test as a possible start probability.  Must
    ''' be between 0 (0%) and 1 (100%) inclusive.
    ''' </param>
    ''' <param name="errLog">
    ''' May be nothing.  Specifies the <see cref="Log"/> into which error messages should be 
    ''' recorded.  If nothing is passed, a temporary log may be created to examine if errors
    ''' were encountered during the test.
    ''' </param>
    ''' <returns><paramref name="errLog"/></returns>
    ''' <remarks>Any errors message will be recorded in <paramref name="errLog"/>.</remarks>
    Public Overridable Function TestStartProbability(potential As Double, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If Me.IsNull() Then Return errLog

        If potential < 0 OrElse potential > 1 Then
            LOGENTMGR.AddEntryIf(
                ERRS.INVALID_START_PROB, errLog, Me, Driver.LogEntryRegistry,
                Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Verifies the validity of the <see cref="StartFailureMTTR">start failure MTTR distribution</see>
    ''' for this <see cref="FossilGeneratorSpec"/> and logs any issues to <paramref name="errLog"/>.
    ''' </summary>
    ''' <param name="errLog">
    ''' The <see cref="Log"/> into which errors encountered while testing that the start failure
    ''' MTTR distribution is valid.
    ''' </param>
    ''' <returns><paramref name="errLog"/></returns>
    Public Overridable Function CheckStartFailureMTTR(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' A missing distribution matters only when the spec can fail to start, and it is
        ' logged as a warning rather than a validation error.
        If CanFailToStart AndAlso Me._startMTTRDist Is Nothing Then
            LOGENTMGR.AddEntryIf(ERRS.NO_STRT_FAIL_MTTR, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString)
        ElseIf Me._startMTTRDist IsNot Nothing Then
            ' The distribution's findings go into their own log and pass through
            ' ProcessDistributionMessages before being merged into errLog.
            Dim ds As Log = Me._startMTTRDist.CheckDistribution()
            ProcessDistributionMessages(Me, "", "Start MTTR", ds)

            errLog.Merge(ds)
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' It gets the time between starting a fossil-powered generator and when it is able to 
    ''' produce power (not including synchronization delays).  By default, it is set to 10 seconds and
    ''' must be non-negative.
    ''' </summary>
    ''' <value>Must be non-negative.</value>
    <EventAffiliatedValue()>
    <System.ComponentModel.Description("The amount of time from when the generator is started until it is capable of full power output (not counting any synchronization delays)")>
    Public Property StartupTime As Double
        Get
            Return Me._startupTime
        End Get
        Set(value As Double)
            Me.StartupTime(New UndoPack("")) = value
        End Set
    End Property
    ''' <summary>
    ''' Get or set teh the time between starting a fossil-powered generator and when it is able to 
    ''' produce power (not including synchronization delays).  By default, it is set to 10 seconds and
    ''' must be non-negative.
    ''' </summary>
    ''' <value>Must be non-negative.</value>
    Public WriteOnly Property StartupTime(undos As IUndoPack) As Double
        Set(value As Double)
            ' The Changing event passed here reaches me_ChangingStartupTime, which cancels
            ' negative values.
            MyBase.UndoManager.ExecuteUndoablePropertyChange(Me, STRT_TIME_TAG, Me._startupTime,
                value, Me.ChangingStartupTimeEvent, Me.AfterChangingStartupTimeEvent, Me.ChangedStartupTimeEvent, Me.ChangeStartupTimeCanceledEvent,
                AddressOf MyBase.RaisePropertyChanged, START_DELAY_PROP, "startup time change",
                Common.Entities.UtilFuncs.BuildChangeDescription("Startup Time", Me, Me._startupTime, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Get an intentionally vague verbal description of the <see cref="StartupTime"/> of 
    ''' components of this type.  Mostly suitable for UI contexts.
    ''' </summary>
    ''' <value>Not nothing.</value>
    ''' <remarks>This value could change based on the units in which the <see cref="StartupTime"/>
    ''' is measured (though that is unlikely).</remarks>
    Public Shared ReadOnly Property StartupTimeDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(FossilGeneratorSpec), STRT_TIME_TAG)
        End Get
    End Property

    ''' <summary>
    ''' Check that the <see cref="StartupTime"/> property is valid.
    ''' </summary>
    ''' <param name="errLog">
    ''' May be nothing.  The <see cref="Log"/> into which errors encountered while testing the 
    ''' usability of this generator specification for a simulation are entered.  If nothing, errors
    ''' are entered into a temporary log.
    ''' </param>
    ''' <returns><paramref name="errLog"/></returns>
    ''' <remarks>Negative values are recorded as errors in <paramref name="errLog"/>.</remarks>
    Public Overridable Function CheckStartupTime(Optional ByVal errLog As Log = Nothing) As Log
        ' Stored and proposed values share one rule by going through TestStartupTime.
        Return TestStartupTime(_startupTime, errLog)
    End Function

    ''' <summary>
    ''' Verifies that the <paramref name="potential"/> startup time value for 
    ''' the component is valid and may be used for a simulation.
    ''' </summary>
    ''' <param name="potential">
    ''' The <see cref="Double"/> value to test as a possible startup time.  Must
    ''' be non-negative.
    ''' </param>
    ''' <param name="errLog">
    ''' May be nothing.  Specifies the <see cref="Log"/> into which error messages should be 
    ''' recorded.  If nothing is passed, a temporary log may be created to examine if errors
    ''' were encountered during the test.
    ''' </param>
    ''' <returns><paramref name="errLog"/></returns>
    ''' <remarks>Any errors message will be recorded in <paramref name="errLog"/>.</remarks>
    Public Overridable Function TestStartupTime(potential As Double, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If Me.IsNull() Then Return errLog

        If potential < 0 Then
            LOGENTMGR.AddEntryIf(
                ERRS.NEGATIVE_START_DELAY, errLog, Me, Driver.LogEntryRegistry,
                Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Get or set the amount of thermal heat that can be recovered for each kW of electrical
    ''' energy produced.
    ''' </summary>
    <EventAffiliatedValue(),
     System.ComponentModel.Description("The amount of usable heat that can be recovered from this generator during its operations in kW heat per kW of electricity produced (kW/kW).")>
    Public Property RecoverableHeatRate As Double
        Get
            Return _recHeatRate
        End Get
        Set(value As Double)
            Me.RecoverableHeatRate(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the amount of thermal heat that can be recovered for each kW of electrical
    ''' energy produced.
    ''' </summary>
    Public WriteOnly Property RecoverableHeatRate(undos As IUndoPack) As Double
        Set(value As Double)
            ' The Changing event passed here reaches me_ChangingRecoverableHeatRate, which
            ' cancels negative values.
            Me.UndoManager.ExecuteUndoablePropertyChange(Me, REC_HEAT_RATE_TAG, Me._recHeatRate,
                value, Me.ChangingRecoverableHeatRateEvent, Me.AfterChangingRecoverableHeatRateEvent, Me.ChangedRecoverableHeatRateEvent, Me.ChangeRecoverableHeatRateCanceledEvent,
                AddressOf MyBase.RaisePropertyChanged, HEAT_RATE_PROP, "recoverable heat rate change", Common.Entities.UtilFuncs.BuildChangeDescription("Recoverable heat rate", Me, Me._recHeatRate, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Get an intentionally vague verbal description of the <see cref="RecoverableHeatRate"/> of 
    ''' components of this type.  Mostly suitable for UI contexts.
    ''' </summary>
    Public Shared ReadOnly Property RecoverableHeatRateDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(FossilGeneratorSpec), REC_HEAT_RATE_TAG)
        End Get
    End Property

    ''' <summary>
    ''' Check that the <see cref="RecoverableHeatRate"/> property is valid.
    ''' </summary>
    ''' <param name="errLog">
    ''' May be nothing.  The <see cref="Log"/> into which errors encountered while testing the 
    ''' usability of this generator specification for a simulation are entered.  If nothing, errors
    ''' are entered into a temporary log.
    ''' </param>
    ''' <returns><paramref name="errLog"/></returns>
    ''' <remarks>Negative values are recorded as errors in <paramref name="errLog"/>.</remarks>
    Public Overridable Function CheckRecoverableHeatRate(Optional ByVal errLog As Log = Nothing) As Log
        ' Stored and proposed heat rates share one rule by going through
        ' TestRecoverableHeatRate.
        Return TestRecoverableHeatRate(_recHeatRate, errLog)
    End Function

    ''' <summary>
    ''' Verifies that the <paramref name="potential"/> recoverable heat rate value for 
    ''' the component is valid and may be used for a simulation.
    ''' </summary>
    ''' <param name="potential">
    ''' The <see cref="Double"/> value to test as a possible recoverable heat rate.  Must
    ''' be non-negative.
    ''' </param>
    ''' <param name="errLog">
    ''' May be nothing.  Specifies the <see cref="Log"/> into which error messages should be 
    ''' recorded.  If nothing is passed, a temporary log may be created to examine if errors
    ''' were encountered during the test.
    ''' </param>
    ''' <returns><paramref name="errLog"/></returns>
    ''' <remarks>Any errors message will be recorded in <paramref name="errLog"/>.</remarks>
    Public Overridable Function TestRecoverableHeatRate(potential As Double, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If Me.IsNull() Then Return errLog

        If potential < 0 Then
            LOGENTMGR.AddEntryIf(
                ERRS.NEGATIVE_HEAT_RATE, errLog, Me, Driver.LogEntryRegistry,
                Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Tests whether this 
    ''' <see cref="FossilGeneratorSpec" />
    '''  has all usable parameters and that the set of parameters are 
    ''' usable together as a set.  
    ''' </summary>
    ''' <param name="errLog">May be null.  An <see cref="Log" /> into 
    ''' which errors encountered while checking for usability are entered.  If null, a temporary log will be 
    ''' used to capture errors.</param>
    ''' <returns><paramref name="errLog" /></returns>
    ''' <remarks>If the parameters are individually usable but cannot be 
    ''' used together for simulation (i.e. maximum less than minimum), then an error is 
    ''' reported to <paramref name="errLog" />.</remarks>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        ' Every check runs even after earlier ones fail, so one call reports all problems. The
        ' base checks run first.
        errLog = MyBase.VerifyUsability(errLog)
        CheckEfficiencyValues(errLog)
        CheckFuelUseValues(errLog)
        Me.CheckStartupTime(errLog)
        CheckHasStartProbabilities(errLog)
        Me.CheckStartProbabilities(errLog)
        Me.CheckStartFailureMTTR(errLog)
        Me.CheckRecoverableHeatRate(errLog)

        Return errLog
    End Function

#End Region 'Properties

#Region "Constructors"

    Shared Sub New()
        ' Each ERRS value gets its prototype here, because the checks log by ERRS key.
        LOGENTMGR = New LogEntryManager(Of Integer)(GetType(FossilGeneratorSpec), False)
        LOGENTMGR.Prototype(ERRS.INVALID_EFF_VAL) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
            "{0} has an invalid efficiency value.  Efficiencies must be in the range [0, 1] (0-100%)",
            "Efficiency values cannot be negative nor can they exceed 100%.  1 or more of the values in this generator specification is unusable.",
            {"The type and name of this fossil generator specification."})
        LOGENTMGR.Prototype(ERRS.NEGATIVE_FUEL_USE_VAL) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
            "{0} has a negative fuel utilization value.",
            "Fuel utilization values must be greater than or equal to 0 and should generally be greater than 0.  1 or more of the values in this generator specification is unusable.",
            {"The type and name of this fossil generator specification."})
        LOGENTMGR.Prototype(ERRS.NEGATIVE_START_DELAY) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
            "{0} cannot have a negative startup time.",
            "The startup time is the time that must pass between when the command to start the generator is received and when the generator is capable of providing power (synchronization not included in this delay).  That value must be a non-negative number.  Otherwise, the generator would be capable of providing power before it is started.  Zero is an acceptable value for certain kinds of analyses where this delay is not of interest.",
            {"The type and name of this generator specification."})
        LOGENTMGR.Prototype(ERRS.INVALID_START_PROB) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
            "{0} cannot have an invalid startup probability value.  Startup probabilities must be in the range [0, 1] (0-100%)",
            "Probabilities values cannot be negative nor can they exceed 100%.  1 or more of the values in this generator specification is unusable.",
            {"The type and name of this fossil generator specification."})
        LOGENTMGR.Prototype(ERRS.NO_START_PROBS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
            "{0} has no start probability values entered.",
            "At least 1 entry must be made for start probability.",
            {"The type and name of this fossil generator specification."})
        ' This entry alone uses the WARNING category, so a missing start failure MTTR is
        ' reported without being a validation error.
        LOGENTMGR.Prototype(ERRS.NO_STRT_FAIL_MTTR) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.WARNING,
            "{0} can fail to start but does not have a startup failure mean time to repair distribution.",
            "Without a mean time to repair distribution for startup failures, the islanded simulator will consider a generator to be out of service for the duration of a utility outage whenever all start attempts result in failure to start.  If this is the desired behavior, then this message can be safely ignored.",
            {"The type and name of this fossil generator specification."})
        LOGENTMGR.Prototype(ERRS.NEGATIVE_HEAT_RATE) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
            "{0} cannot have a negative recoverable heat rate.",
            "The heat rate is the amount of thermal energy that can be drawn of this generator as it operates.  A negative number would indicate that the generator absorbs heat as it operates which is not a supported operational scenario.",
            {"The type and name of this generator specification."})
        ' The assertion runs after every prototype has been set.
        LOGENTMGR.AssertEntityType(GetType(FossilGeneratorSpec))
    End Sub

    ''' <summary>
    ''' Create a new <see cref="FossilGeneratorSpec"/> with
    ''' the empty string as its name.  The efficiency and 
    ''' fuel utilization values are set to their defaults.
    ''' </summary>
    Public Sub New()
        Me.New(String.Empty)
    End Sub

    ''' <summary>
    ''' Create a new <see cref="FossilGeneratorSpec"/> with
    ''' name <paramref name="name"/>.  The efficiency and 
    ''' fuel utilization values are set to their defaults.
    ''' </summary>
    ''' <param name="name">Not nothing.  May be the empty string but 
    ''' not nothing.</param>
    Public Sub New(ByVal name As String)
        MyBase.New(name)
        ' 10 / 3600 ≈ 0.00278 hours, which is 10 seconds; startup times are always stored in
        ' hours.
        Me._startupTime = 10.0 / 3600.0 '10 sec in hours
        Me._recHeatRate = 0.0
        ' DefaultFuelUseValues is overridden in derived classes but called here, before the
        ' derived constructor body and its field initializers have run, so overrides must not
        ' depend on derived instance state. The length of this array fixes the list length for
        ' the life of the object, because the handlers below cancel every addition and
        ' removal.
        Me.myFuelUsePerfVals = New ObservableBindingListWithUndo(Of Double)(Me.DefaultFuelUseValues, 0, SortType.UNSORTED)
        Me.myEffPerfVals = New ObservableBindingListWithUndo(Of Double)(Me.DefaultEfficiencyValues, 0, SortType.UNSORTED)
        ' A single entry of 1 means the first attempt always succeeds, so CanFailToStart is
        ' False and no start failure MTTR is required.
        Me.myStartProbs = New ObservableBindingListWithUndo(Of Double)() From {1}
    End Sub

    ''' <summary>
    ''' Copy constructor for a <see cref="FossilGeneratorSpec"/>.  The new specification 
    ''' will have the same name and its
    ''' </summary>
    ''' <param name="copy">Not nothing</param>
    ''' <param name="copyUID">True to make this a copy of <paramref name="copy"/> regardless
    ''' of the UID, false to generate a new UID.  Defaults to false.</param>
    Public Sub New(ByVal copy As FossilGeneratorSpec, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
        Me._startupTime = 10.0 / 3600.0 '10 sec in hours
        Me._recHeatRate = 0.0
        ' Each spec gets its own list objects, so later edits to one spec do not reach the
        ' other.
        Me.myFuelUsePerfVals = New ObservableBindingListWithUndo(Of Double)(copy.myFuelUsePerfVals, SortType.UNSORTED)
        Me.myEffPerfVals = New ObservableBindingListWithUndo(Of Double)(copy.myEffPerfVals, SortType.UNSORTED)
        Me.myStartProbs = New ObservableBindingListWithUndo(Of Double)(copy.myStartProbs, SortType.UNSORTED)
        ' The distribution is cloned rather than shared, and Nothing stays Nothing.
        Me._startMTTRDist = copy._startMTTRDist?.Clone
        Me._startupTime = copy._startupTime
        Me._recHeatRate = copy._recHeatRate
    End Sub

#End Region 'Constructors

#Region "Methods"

    Public Overrides Sub CopyFrom(other As IEntity, Optional copyUID As Boolean = False, Optional undos As IUndoPack = Nothing)
        ' Copying from itself must stop here. Otherwise the Clear below would empty the source
        ' list before its start probabilities are read back, and they would be lost.
        If other Is Me Then Return
        ' All changes below go into one pack, so the whole copy undoes as a unit.
        If undos Is Nothing Then undos = Common.Entities.UtilFuncs.BuildCopyFromUndoPack(other, Me)
        ' The base part is copied first. If other is not a FossilGeneratorSpec, only the base
        ' part is copied.
        MyBase.CopyFrom(other, copyUID, undos)

        Dim fgs = TryCast(other, FossilGeneratorSpec)
        If fgs Is Nothing Then Return

        Me.StartupTime(undos) = fgs._startupTime
        Me.RecoverableHeatRate(undos) = fgs._recHeatRate
        ' The distribution is cloned so the two specs never share one instance, and a missing
        ' source distribution stays Nothing.
        Me.StartFailureMTTR(undos) = fgs?._startMTTRDist?.Clone()
        ' Start probabilities vary in count, so they are cleared and re-added. The efficiency
        ' and fuel use lists cannot grow or shrink, so they are overwritten by index.
        myStartProbs.Clear(undos)
        ' Both specs must have efficiency and fuel use lists of equal length, because these
        ' lists cannot grow. Each indexed write passes through the ChangingItem validation.
        For i = 0 To fgs.myEffPerfVals.Count - 1
            myEffPerfVals.Item(i, undos) = fgs.myEffPerfVals(i)
        Next
        For i = 0 To fgs.myFuelUsePerfVals.Count - 1
            myFuelUsePerfVals.Item(i, undos) = fgs.myFuelUsePerfVals(i)
        Next
        For Each v In fgs.myStartProbs
            myStartProbs.Add(v, undos)
        Next
    End Sub

    Public Overrides Function Difference(other As Specification, Optional intoDict As IDictionary(Of String, Pair(Of Object, Object)) = Nothing) As IDictionary(Of String, Pair(Of Object, Object))
        intoDict = MyBase.Difference(other, intoDict)
        Dim fgs = TryCast(other, FossilGeneratorSpec)
        If fgs Is Nothing Then Return intoDict

        ' Lists are compared by their ";"-joined text, which is also what gets reported as the
        ' two values.
        Dim myEff = String.Join(Of Double)(";", EfficiencyValues)
        Dim otherEff = String.Join(Of Double)(";", fgs.EfficiencyValues)
        If myEff <> otherEff Then
            ' Key names must differ from any added by the base Difference, because
            ' IDictionary.Add rejects a key that is already present.
            intoDict.Add("Efficiency Values", New Pair(Of Object, Object)(myEff, otherEff))
        End If

        Dim myFuel = String.Join(Of Double)(";", FuelUseValues)
        Dim otherFuel = String.Join(Of Double)(";", fgs.FuelUseValues)
        If myFuel <> otherFuel Then
            intoDict.Add("Fuel Use Values", New Pair(Of Object, Object)(myFuel, otherFuel))
        End If

        Dim myProbs = String.Join(Of Double)(";", StartProbabilities)
        Dim otherProbs = String.Join(Of Double)(";", fgs.StartProbabilities)
        If myProbs <> otherProbs Then
            intoDict.Add("Start Probabilities", New Pair(Of Object, Object)(myProbs, otherProbs))
        End If

        ' Either side may be Nothing, and the reported detail text is then Nothing too.
        If Not Common.Util.UtilFuncs.EqualsMaybeNull(Of IDistribution, IDistribution)(_startMTTRDist, fgs._startMTTRDist, Nothing) Then
            intoDict.Add("Startup Repair MTTR Distribution", New Pair(Of Object, Object)(_startMTTRDist?.ToDetailString(), fgs._startMTTRDist?.ToDetailString()))
        End If

        ' Values are compared exactly, so any difference in the stored doubles is reported.
        If StartupTime <> fgs.StartupTime Then
            intoDict.Add("Startup Time", New Pair(Of Object, Object)(StartupTime, fgs.StartupTime))
        End If

        If RecoverableHeatRate <> fgs.RecoverableHeatRate Then
            intoDict.Add("Recoverable Heat Rate", New Pair(Of Object, Object)(RecoverableHeatRate, fgs.RecoverableHeatRate))
        End If

        Return intoDict
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim fgs = TryCast(obj, FossilGeneratorSpec)
        ' This delegates to operator =, so both comparisons use the same fields.
        Return fgs IsNot Nothing AndAlso Me = fgs
    End Function

    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        If Not MyBase.Equals(other, idMap) Then Return False
        Dim fgs = TryCast(other, FossilGeneratorSpec)
        If fgs Is Nothing Then Return False
        ' Doubles are compared exactly. The fields compared here must match operator =,
        ' NonGUIDEquals and Difference.
        If _startupTime <> fgs._startupTime OrElse _recHeatRate <> fgs._recHeatRate Then Return False
        If Not Common.Util.UtilFuncs.EqualsMaybeNull(Of IDistribution, IDistribution)(_startMTTRDist, fgs._startMTTRDist, Nothing) Then Return False
        If Not Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(myEffPerfVals, fgs.myEffPerfVals, Nothing) Then Return False
        If Not Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(myFuelUsePerfVals, fgs.myFuelUsePerfVals, Nothing) Then Return False
        Return Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(myStartProbs, fgs.myStartProbs, Nothing)
    End Function

    Public Overrides Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Dim fgs = TryCast(other, FossilGeneratorSpec)
        If fgs Is Nothing Then Return False
        ' This uses the same field comparison as Equals(IEntity, GUIDMapManager); only the
        ' base call differs.
        If _startupTime <> fgs._startupTime OrElse _recHeatRate <> fgs._recHeatRate Then Return False
        If Not Common.Util.UtilFuncs.EqualsMaybeNull(Of IDistribution, IDistribution)(_startMTTRDist, fgs._startMTTRDist, Nothing) Then Return False
        If Not Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(myEffPerfVals, fgs.myEffPerfVals, Nothing) Then Return False
        If Not Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(myFuelUsePerfVals, fgs.myFuelUsePerfVals, Nothing) Then Return False
        Return Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(myStartProbs, fgs.myStartProbs, Nothing)
    End Function

    Public Shared Operator =(o1 As FossilGeneratorSpec, o2 As FossilGeneratorSpec) As Boolean
        ' This also covers both sides being Nothing.
        If o1 Is o2 Then Return True
        ' The cast makes this call the GeneratorSpec operator. Comparing the two
        ' FossilGeneratorSpec values directly would call this operator again and recurse
        ' without end.
        If Not (DirectCast(o1, GeneratorSpec) = DirectCast(o2, GeneratorSpec)) Then Return False
        If o1._startupTime <> o2._startupTime OrElse o1._recHeatRate <> o2._recHeatRate Then Return False
        If Not Common.Util.UtilFuncs.EqualsMaybeNull(Of IDistribution, IDistribution)(o1._startMTTRDist, o2._startMTTRDist, Nothing) Then Return False
        If Not Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(o1.myEffPerfVals, o2.myEffPerfVals, Nothing) Then Return False
        If Not Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(o1.myFuelUsePerfVals, o2.myFuelUsePerfVals, Nothing) Then Return False
        Return Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(o1.myStartProbs, o2.myStartProbs, Nothing)
    End Operator

    Public Shared Operator <>(o1 As FossilGeneratorSpec, o2 As FossilGeneratorSpec) As Boolean
        Return Not (o1 = o2)
    End Operator

#Region "Performance Parameters"

    Public MustOverride ReadOnly Property NumberOfPerformanceValues As Integer

    ''' <summary>
    ''' Get the default fuel use values where the index is the percentage of capacity, the value 
    ''' at the index is the amount of fuel that is moved per second at that power level.
    ''' </summary>
    Protected MustOverride ReadOnly Property DefaultFuelUseValues As Double()
    ''' <summary>
    ''' Get the default efficiency values where the index is the percentage of capacity, the value 
    ''' at the index is the % of input energy that is transformed into elecricity for distribution.
    ''' </summary>
    Protected MustOverride ReadOnly Property DefaultEfficiencyValues As Double()

    ''' <summary>
    ''' Each quarter of utilization is a straight line between neighbouring quartile samples, so
    ''' perfVals needs at least 5 entries. Example: samples (0.10, 0.20, 0.28, 0.32, 0.34) at
    ''' util 0.6 use indices 2 and 3. Then f = (0.6 - 0.5) / 0.25 = 0.4, and the result is 0.28
    ''' + 0.4 * (0.32 - 0.28) = 0.296.
    ''' </summary>
    Protected Shared Function Interpolate(util As Double, perfVals As Double()) As Double
        ' A boundary value goes to the lower segment. At util 0.25 this gives perfVals(1),
        ' which is also where the next segment starts, so the curve has no jumps. Utilization
        ' below 0 or above 1 is not clamped: it extrapolates along the first or last segment,
        ' so util 1.2 uses f = 1.8 on the last quarter.
        If util <= 0.25 Then
            Return ComputeInterpolate(util, perfVals, 1)
        ElseIf util <= 0.5 Then
            Return ComputeInterpolate(util, perfVals, 2)
        ElseIf util <= 0.75 Then
            Return ComputeInterpolate(util, perfVals, 3)
        Else
            Return ComputeInterpolate(util, perfVals, 4)
        End If
    End Function

    Protected Shared Function GetPerformanceValue(capacity As Double, forUtilRate As Double,
                                                  data As SortedList(Of Double, Double())) As Double
        ' Capacity first picks or blends a row of quartile samples, and utilization then
        ' interpolates within that row.
        Return Interpolate(forUtilRate, GetPerformanceValues(capacity, data))
    End Function


    ''' <summary>
    ''' Get the performance values for the selected capacity ratings in the data.  
    ''' The index in the list is the utilization rate * 4 and the value is the performance
    ''' at that utilization rate.  In other words, the values comprise a quartile of operation.
    ''' Values are interpolated where necessary.
    ''' </summary>
    ''' <param name="capacity">The capacity of the generator to use in interpolating.</param>
    ''' <param name="data">Data from which to
    ''' interpolate the performance values.  Key = nameplate capacity, Value = 5 values 
    ''' representing the quartiles of operation at the respective capacity.  Must not be empty.</param>
    ''' <returns>The interpolated performance values.</returns>
    ''' <exception cref="ApplicationError">Thrown if <paramref name="data"/> is 
    ''' nothing or empty.</exception>
    Protected Shared Function GetPerformanceValues(capacity As Double,
                                                   data As SortedList(Of Double, Double())) As Double()
        If data Is Nothing OrElse data.Count = 0 _
        Then Throw New ApplicationError("Empty data set encountered in the GetPerformanceValues function of the FossilGeneratorSpec.  This should not be possible.")

        ' A capacity outside the tabulated range takes the values of the nearest end
        ' unchanged; no extrapolation by size is done.
        If capacity < data.First.Key Then Return data.First.Value
        If capacity > data.Last.Key Then Return data.Last.Value

        Dim ndx = Common.Collections.UtilFuncs.BinarySearch(data.Keys, capacity, 0, Integer.MaxValue)
        ' Here and in the two clamps above, the array stored in data is returned itself, not a
        ' copy. Callers must therefore not alter the returned values.
        If ndx.Second Then Return data(capacity)

        ' Here capacity lies strictly between the first and last keys and is not itself a key.
        ' The code relies on ndx.First being the index of the first key above capacity, with
        ' ndx.First - 1 the key below it.
        Dim loV = data.Keys(ndx.First - 1)
        Dim hiV = data.Keys(ndx.First)
        Dim loPV = data(loV)
        Dim hiPV = data(hiV)
        ' Example: keys 100 and 200 with capacity 150 give fr = 0.5, so each of the five
        ' quartile values is the midpoint of the two rows. Only indices 0 to 4 are read, so
        ' every row needs at least 5 entries.
        Dim fr = (capacity - loV) / (hiV - loV)

        Return {((hiPV(0) - loPV(0)) * fr) + loPV(0),
                ((hiPV(1) - loPV(1)) * fr) + loPV(1),
                ((hiPV(2) - loPV(2)) * fr) + loPV(2),
                ((hiPV(3) - loPV(3)) * fr) + loPV(3),
                ((hiPV(4) - loPV(4)) * fr) + loPV(4)}
    End Function

    ''' <summary>
    ''' Extrapolates index 0 the values to the left of index zero.  <paramref name="inLst"/> 
    ''' must contains at least 2 entries.
    ''' </summary>
    ''' <param name="inLst">Items 0 and 1 are used to extrapolate to index -1.</param>
    ''' <returns>Extrapolated value.</returns>
    ''' <remarks>The extrapolation is not allowed to extend below 0.</remarks>
    Protected Shared Function Extrapolate0(inLst As IReadOnlyList(Of Double)) As Double
        ' Example: (0.3, 0.5) gives 0.3 - 0.2 = 0.1, while (0.1, 0.4) would give -0.2 and
        ' returns 0. Fewer than two entries cannot be extrapolated.
        Return Math.Max(inLst(0) - (inLst(1) - inLst(0)), 0)
    End Function


#End Region  'Performance Parameters

#Region "Fuel Use Values"

    ''' <summary>
    ''' The fuel use list keeps one entry per quartile in a fixed order. Only value changes are
    ''' allowed, so every addition is cancelled with a validation reason.
    ''' </summary>
    Private Sub myFuelUsePerfVals_AddingItem(sender As Object, args As ModifyingListEventArgs(Of Double)) Handles myFuelUsePerfVals.AddingItem
        args.CancelWithReason(
            "The number of values allowed for the fuel use values of " & Me.GetTypeAndIDString() & " is fixed at " & Me.DefaultFuelUseValues.Count &
                        ".  Values cannot be added or removed.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' This handler is a backstop. AddingItem has already cancelled any addition, so reaching
    ''' this point means the list length changed anyway, and the error stops the spec from
    ''' continuing with a wrong number of quartiles.
    ''' </summary>
    Private Sub myFuelUsePerfVals_AddedItem(sender As Object, args As ModifiedListEventArgs(Of Double)) Handles myFuelUsePerfVals.AddedItem
        Throw New ApplicationError(
            "The number of values allowed for the fuel use values of " & Me.GetTypeAndIDString() & " is fixed at " & Me.DefaultFuelUseValues.Count &
            ".  Values cannot be added or removed.  It should not have been possible to reach this block of code (AddedItem).")
    End Sub

    Private Sub myFuelUsePerfVals_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of Double)) Handles myFuelUsePerfVals.RemovingItem
        args.CancelWithReason(
            "The number of values allowed for the fuel use values of " & Me.GetTypeAndIDString() & " is fixed at " & Me.DefaultFuelUseValues.Count &
                        ".  Values cannot be added or removed.", LogCategories.Error)
    End Sub

    Private Sub myFuelUsePerfVals_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of Double)) Handles myFuelUsePerfVals.RemovedItem
        Throw New ApplicationError(
            "The number of values allowed for the fuel use values of " & Me.GetTypeAndIDString() & " is fixed at " & Me.DefaultFuelUseValues.Count &
            ".  Values cannot be added or removed.  It should not have been possible to reach this block of code (RemovedItem).")
    End Sub

    Private Sub myFuelUsePerfVals_MovingItem(sender As Object, args As MovingListItemEventArgs(Of Double)) Handles myFuelUsePerfVals.MovingItem
        args.CancelWithReason(
            "The fuel use values of " & Me.GetTypeAndIDString() & " are in a predefined order and cannot be moved around.", LogCategories.Error)
    End Sub

    Private Sub myFuelUsePerfVals_MovedItem(sender As Object, args As MovedListItemEventArgs(Of Double)) Handles myFuelUsePerfVals.MovedItem
        Throw New ApplicationError(
            "The fuel use values of " & Me.GetTypeAndIDString() & " are in a predefined order and cannot be moved around.  It should not have been possible to reach this block of code (MovedItem).")
    End Sub

    ''' <summary>
    ''' The list has a fixed number of entries, so there is no valid new item to create.
    ''' </summary>
    Private Sub myFuelUsePerfVals_CreateNewItem(forList As Object, ByRef item As Double) Handles myFuelUsePerfVals.CreateNewItem
        Throw New ApplicationError(
            "The number of values allowed for the fuel use values of " & Me.GetTypeAndIDString() & " is fixed at " & Me.DefaultFuelUseValues.Count &
            ".  Values cannot be added or removed.  It should not have been possible to reach this block of code (CreateNewItem).")
    End Sub

    Private Sub myFuelUsePerfVals_ChangingItem(sender As Object, args As ModifyingListValueEventArgs(Of Double)) Handles myFuelUsePerfVals.ChangingItem
        ' Raising ChangingFuelUtilizationValue is also how a new value gets validated:
        ' me_ChangingFuelUtilizationValue handles it and cancels negative values.
        If ChangingFuelUtilizationValueEvent Is Nothing Then Return
        ' The index is the quartile, so index 3 reads as "75%".
        Dim str = (args.Index * 25).ToString()
        args.Context = "Change of " & str & "% fuel utilization value from " & args.CurrentValue & " to " & args.NewValue & " for " & Me.GetTypeAndIDString() & "."

        RaiseEvent ChangingFuelUtilizationValue(Me, args)
    End Sub

    Private Sub myFuelUsePerfVals_AfterChangingItem(sender As Object, args As ModifyingListValueEventArgs(Of Double)) Handles myFuelUsePerfVals.AfterChangingItem
        RaiseEvent AfterChangingFuelUtilizationValue(Me, args)
    End Sub

    Private Sub myFuelUsePerfVals_ChangedItem(sender As Object, args As ModifiedListValueEventArgs(Of Double)) Handles myFuelUsePerfVals.ChangedItem
        RaisePropertyChanged(FUEL_USE_VALS_TAG)
        ' When no undo pack is resolved, no undo entry is recorded and
        ' ChangedFuelUtilizationValue is not raised. The property change above is raised
        ' either way.
        Dim undo = ResolveUndoPack(Me.myFuelUsePerfVals, Me.ChangedFuelUtilizationValueEvent)
        If undo IsNot Nothing Then
            Dim str = (args.Index * 25).ToString()
            Dim ctx = "Change " & str & "% fuel utilization value from " & args.OldValue & " to " & args.NewValue & " for " & Me.GetTypeAndIDString() & "."
            ' Old value, new value and index are all kept, so undo writes back the exact entry
            ' that changed.
            undo.Add(New UndoableListValueChange(Of Double)(Me.myFuelUsePerfVals, args.OldValue, args.NewValue, args.Index, ctx))
            RaiseEvent ChangedFuelUtilizationValue(Me, New ModifiedListValueWithUndoEventArgs(Of Double)(args, undo))
        End If
    End Sub

    Private Sub myFuelUsePerfVals_ChangeItemCanceled(sender As Object, args As ModifyListValueCanceledEventArgs(Of Double)) Handles myFuelUsePerfVals.ChangeItemCanceled
        RaiseEvent ChangeFuelUtilizationValueCanceled(Me, args)
    End Sub

#End Region  'Fuel Use Values

#Region "Effiency Values"

    ''' <summary>
    ''' The efficiency list follows the same fixed-length, fixed-order rule as the fuel use
    ''' list.
    ''' </summary>
    Private Sub myEffPerfVals_AddingItem(sender As Object, args As ModifyingListEventArgs(Of Double)) Handles myEffPerfVals.AddingItem
        args.CancelWithReason(
            "The number of values allowed for the efficiency values of " & Me.GetTypeAndIDString() & " is fixed at " & Me.DefaultEfficiencyValues.Count &
                        ".  Values cannot be added or removed.", LogCategories.Error)
    End Sub

    Private Sub myEffPerfVals_AddedItem(sender As Object, args As ModifiedListEventArgs(Of Double)) Handles myEffPerfVals.AddedItem
        Throw New ApplicationError(
            "The number of values allowed for the efficiency values of " & Me.GetTypeAndIDString() & " is fixed at " & Me.DefaultEfficiencyValues.Count &
            ".  Values cannot be added or removed.  It should not have been possible to reach this block of code (AddedItem).")
    End Sub

    Private Sub myEffPerfVals_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of Double)) Handles myEffPerfVals.RemovingItem
        args.CancelWithReason(
            "The number of values allowed for the efficiency values of " & Me.GetTypeAndIDString() & " is fixed at " & Me.DefaultEfficiencyValues.Count &
                        ".  Values cannot be added or removed.", LogCategories.Error)
    End Sub

    Private Sub myEffPerfVals_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of Double)) Handles myEffPerfVals.RemovedItem
        Throw New ApplicationError(
            "The number of values allowed for the efficiency values of " & Me.GetTypeAndIDString() & " is fixed at " & Me.DefaultEfficiencyValues.Count &
            ".  Values cannot be added or removed.  It should not have been possible to reach this block of code (RemovedItem).")
    End Sub

    Private Sub myEffPerfVals_MovingItem(sender As Object, args As MovingListItemEventArgs(Of Double)) Handles myEffPerfVals.MovingItem
        args.CancelWithReason(
            "The efficiency values of " & Me.GetTypeAndIDString() & " are in a predefined order and cannot be moved around.", LogCategories.Error)
    End Sub

    Private Sub myEffPerfVals_MovedItem(sender As Object, args As MovedListItemEventArgs(Of Double)) Handles myEffPerfVals.MovedItem
        Throw New ApplicationError(
            "The efficiency values of " & Me.GetTypeAndIDString() & " are in a predefined order and cannot be moved around.  It should not have been possible to reach this block of code (MovedItem).")
    End Sub

    Private Sub myEffPerfVals_CreateNewItem(forList As Object, ByRef item As Double) Handles myEffPerfVals.CreateNewItem
        Throw New ApplicationError(
            "The number of values allowed for the efficiency values of " & Me.GetTypeAndIDString() & " is fixed at " & Me.DefaultEfficiencyValues.Count &
            ".  Values cannot be added or removed.  It should not have been possible to reach this block of code (CreateNewItem).")
    End Sub

    Private Sub myEffPerfVals_ChangingItem(sender As Object, args As ModifyingListValueEventArgs(Of Double)) Handles myEffPerfVals.ChangingItem
        ' Raising ChangingEfficiencyValue reaches me_ChangingEfficiencyValue, which cancels
        ' values outside [0, 1].
        If ChangingEfficiencyValueEvent Is Nothing Then Return
        Dim str = (args.Index * 25).ToString()
        args.Context = "Change of " & str & "% efficiency value from " & args.CurrentValue & " to " & args.NewValue & " for " & Me.GetTypeAndIDString() & "."
        RaiseEvent ChangingEfficiencyValue(Me, args)
    End Sub

    Private Sub myEffPerfVals_AfterChangingItem(sender As Object, args As ModifyingListValueEventArgs(Of Double)) Handles myEffPerfVals.AfterChangingItem
        RaiseEvent AfterChangingEfficiencyValue(Me, args)
    End Sub

    Private Sub myEffPerfVals_ChangedItem(sender As Object, args As ModifiedListValueEventArgs(Of Double)) Handles myEffPerfVals.ChangedItem
        RaisePropertyChanged(EFF_VALS_TAG)
        ' As with fuel use, the Changed event and the undo entry depend on a pack being
        ' resolved.
        Dim undo = ResolveUndoPack(Me.myEffPerfVals, Me.ChangedEfficiencyValueEvent)
        If undo IsNot Nothing Then
            Dim str = (args.Index * 25).ToString()
            Dim ctx = "Change " & str & "% efficiency value from " & args.OldValue & " to " & args.NewValue & " for " & Me.GetTypeAndIDString() & "."
            undo.Add(New UndoableListValueChange(Of Double)(Me.myEffPerfVals, args.OldValue, args.NewValue, args.Index, ctx))
            RaiseEvent ChangedEfficiencyValue(Me, New ModifiedListValueWithUndoEventArgs(Of Double)(args, undo))
        End If
    End Sub

    Private Sub myEffPerfVals_ChangeItemCanceled(sender As Object, args As ModifyListValueCanceledEventArgs(Of Double)) Handles myEffPerfVals.ChangeItemCanceled
        RaiseEvent ChangeEfficiencyValueCanceled(Me, args)
    End Sub

#End Region 'Efficiency Values

#Region "Start Probabilities"

    Private Sub myStartProbs_AddingItem(sender As Object, args As ModifyingListEventArgs(Of Double)) Handles myStartProbs.AddingItem
        If AddingStartProbabilityEvent Is Nothing Then Return

        args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Me, args.Index.ToOrdinal() & " start probability value of " & args.Item.ToString("p"))

        RaiseEvent AddingStartProbability(Me, args)
    End Sub

    Private Sub myStartProbs_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of Double)) Handles myStartProbs.AfterAddingItem
        RaiseEvent AfterAddingStartProbability(Me, args)
    End Sub

    Private Sub myStartProbs_AddedItem(sender As Object, args As ModifiedListEventArgs(Of Double)) Handles myStartProbs.AddedItem
        RaisePropertyChanged(STRT_PROBS_TAG)
        Dim undo = ResolveUndoPack(Me.myStartProbs, Me.AddedStartProbabilityEvent)
        If undo IsNot Nothing Then
            ' The undo entry keeps both the item and its index, so undo removes exactly the
            ' added entry.
            undo.Add(New UndoableListInsert(Of Double)(Me.myStartProbs, args.Item, args.Index, "Add " & args.Index.ToOrdinal() & " startup probability value (" & args.Item.ToString("p") & ") to " & Me.GetTypeAndIDString() & "."))
            RaiseEvent AddedStartProbability(Me, New ModifiedListWithUndoEventArgs(Of Double)(args, undo))
        End If
    End Sub

    Private Sub myStartProbs_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of Double)) Handles myStartProbs.AddItemCanceled
        RaiseEvent AddStartProbabilityCanceled(Me, args)
    End Sub

    Private Sub myStartProbs_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of Double)) Handles myStartProbs.RemovingItem
        If RemovingStartProbabilityEvent Is Nothing Then Return

        args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Me, args.Index.ToOrdinal() & " start probability value of " & args.Item.ToString("p"))

        RaiseEvent RemovingStartProbability(Me, args)
    End Sub

    Private Sub myStartProbs_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of Double)) Handles myStartProbs.AfterRemovingItem
        RaiseEvent AfterRemovingStartProbability(Me, args)
    End Sub

    Private Sub myStartProbs_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of Double)) Handles myStartProbs.RemovedItem
        RaisePropertyChanged(STRT_PROBS_TAG)
        Dim undo = ResolveUndoPack(Me.myStartProbs, Me.RemovedStartProbabilityEvent)
        If undo IsNot Nothing Then
            ' The removal undo keeps the item and its index, so undo puts the value back where
            ' it was.
            undo.Add(New CheckedUndoableListRemove(Of Double)(Me.myStartProbs, args.Item, args.Index, "Remove " & args.Index.ToOrdinal() & " startup probability value (" & args.Item.ToString("p") & ") from " & Me.GetTypeAndIDString() & "."))
            RaiseEvent RemovedStartProbability(Me, New ModifiedListWithUndoEventArgs(Of Double)(args, undo))
        End If
    End Sub

    Private Sub myStartProbs_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of Double)) Handles myStartProbs.RemoveItemCanceled
        RaiseEvent RemoveStartProbabilityCanceled(Me, args)
    End Sub

    Private Sub myStartProbs_ChangingItem(sender As Object, args As ModifyingListValueEventArgs(Of Double)) Handles myStartProbs.ChangingItem
        If ChangingStartProbabilityEvent Is Nothing Then Return

        args.Context = "Change of " & args.Index.ToOrdinal() & " startup probability value in " & Me.GetTypeAndIDString() & " from " & args.CurrentValue.ToString("p") & " to " & args.NewValue.ToString("p") & "."

        RaiseEvent ChangingStartProbability(Me, args)
    End Sub

    Private Sub myStartProbs_AfterChangingItem(sender As Object, args As ModifyingListValueEventArgs(Of Double)) Handles myStartProbs.AfterChangingItem
        RaiseEvent AfterChangingStartProbability(Me, args)
    End Sub

    Private Sub myStartProbs_ChangedItem(sender As Object, args As ModifiedListValueEventArgs(Of Double)) Handles myStartProbs.ChangedItem
        RaisePropertyChanged(STRT_PROBS_TAG)
        Dim undo = ResolveUndoPack(Me.myStartProbs, Me.ChangedStartProbabilityEvent)
        If undo IsNot Nothing Then
            undo.Add(New UndoableListValueChange(Of Double)(Me.myStartProbs, args.OldValue, args.NewValue, args.Index, "Change of " & args.Index.ToOrdinal() & " startup probability value in " & Me.GetTypeAndIDString() & " from " & args.OldValue.ToString("p") & " to " & args.NewValue.ToString("p") & "."))
            RaiseEvent ChangedStartProbability(Me, New ModifiedListValueWithUndoEventArgs(Of Double)(args, undo))
        End If
    End Sub

    Private Sub myStartProbs_ChangeItemCanceled(sender As Object, args As ModifyListValueCanceledEventArgs(Of Double)) Handles myStartProbs.ChangeItemCanceled
        RaiseEvent ChangeStartProbabilityCanceled(Me, args)
    End Sub

    Private Sub myStartProbs_MovingItem(sender As Object, args As MovingListItemEventArgs(Of Double)) Handles myStartProbs.MovingItem
        If MovingStartProbabilityEvent Is Nothing Then Return

        args.Context = "Move of startup probability value " & args.Item.ToString("p") & " in " & Me.GetTypeAndIDString() & " from index " & args.Index & " to " & args.NewIndex & "."

        RaiseEvent MovingStartProbability(Me, args)
    End Sub

    Private Sub myStartProbs_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of Double)) Handles myStartProbs.AfterMovingItem
        RaiseEvent AfterMovingStartProbability(Me, args)
    End Sub

    Private Sub myStartProbs_MovedItem(sender As Object, args As MovedListItemEventArgs(Of Double)) Handles myStartProbs.MovedItem
        RaisePropertyChanged(STRT_PROBS_TAG)
        Dim undo = ResolveUndoPack(Me.myStartProbs, Me.MovedStartProbabilityEvent)
        If undo IsNot Nothing Then
            ' Undo and redo both call Move(Integer, Integer) with mirrored arguments, so each
            ' reverses the other. A move from 2 to 0 is reversed by a move from 0 to 2.
            Dim mi = Me.myStartProbs.GetType.GetMethod("Move", {GetType(Integer), GetType(Integer)})
            undo.Add(
                New UndoableComplimentaryMethodCall(
                Me.myStartProbs, mi, mi,
                {args.Index, args.OldIndex},
                {args.OldIndex, args.Index},
                "Move of startup probability value " & args.Item.ToString("p") & " in " & Me.GetTypeAndIDString() & " from index " & args.OldIndex & " to " & args.Index & "."))
            RaiseEvent MovedStartProbability(Me, New MovedListItemWithUndoEventArgs(Of Double)(args, undo))
        End If
    End Sub

    Private Sub myStartProbs_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of Double)) Handles myStartProbs.MoveItemCanceled
        RaiseEvent MoveStartProbabilityCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Function for creating new items in <see cref="StartProbabilities"/> by the event
    ''' infrastructure.  It sets <paramref name="item"/> to 1 (100% start probability).
    ''' </summary>
    Private Sub myStartProbs_CreateNewItem(forList As Object, ByRef item As Double) Handles myStartProbs.CreateNewItem
        ' A new attempt starts at 1 (certain success), matching the constructor default.
        item = 1.0
    End Sub

    ''' <summary>
    ''' Proposed values are tested before they are stored, and any log entry from the test
    ''' cancels the change.
    ''' </summary>
    Private Sub me_ChangingEfficiencyValue(sender As FossilGeneratorSpec, args As ModifyingListValueEventArgs(Of Double)) Handles Me.ChangingEfficiencyValue
        args.CancelIfErrors(TestEfficiencyValue(args.NewValue))
    End Sub

    Private Sub me_ChangingFuelUtilizationValue(sender As FossilGeneratorSpec, args As ModifyingListValueEventArgs(Of Double)) Handles Me.ChangingFuelUtilizationValue
        args.CancelIfErrors(TestFuelUseValue(args.NewValue))
    End Sub

#End Region  'Start Probabilities

#Region "Startup Time"

    ''' <summary>
    ''' Negative startup times are cancelled before they are stored.
    ''' </summary>
    Private Sub me_ChangingStartupTime(sender As FossilGeneratorSpec, args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingStartupTime
        args.CancelIfErrors(Me.TestStartupTime(args.NewValue))
    End Sub

#End Region  'Startup Time

#Region "Recoverable Heat Rate"

    ''' <summary>
    ''' Negative heat rates are cancelled before they are stored.
    ''' </summary>
    Private Sub me_ChangingRecoverableHeatRate(sender As FossilGeneratorSpec, args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingRecoverableHeatRate
        args.CancelIfErrors(Me.TestRecoverableHeatRate(args.NewValue))
    End Sub

#End Region  'Recoverable Heat Rate

    ''' <summary>
    ''' Computes a single interpolate of two values in <paramref name="perfVals"/> where
    ''' the interpolation is performed between the index at <paramref name="hiIndex"/> - 1 and
    ''' the index at <paramref name="hiIndex"/>.
    ''' </summary>
    ''' <param name="util">Must be on interval [0, 1].</param>
    ''' <param name="hiIndex">Between 1 and <paramref name="perfVals"/>.Count - 1.</param>
    ''' <param name="perfVals">Samples for each 25% increment of generator utilization.  All values
    ''' less than 25% utilization are on perfVals(0) to perfVals(1).</param>
    ''' <returns>The interpolated value.</returns>
    Private Shared Function ComputeInterpolate(util As Double, perfVals As Double(), hiIndex As Integer) As Double
        ' hiIndex 1 covers 0-25%, so decr is 0 there; hiIndex 4 covers 75-100%, so decr is
        ' 0.75.
        Return ComputeInterpolate(util, (hiIndex - 1) * 0.25, perfVals(hiIndex), perfVals(hiIndex - 1))
    End Function

    ''' <summary>
    ''' Compute the inerpolated value linearly.
    ''' </summary>
    ''' <param name="util">The utilization value.</param>
    ''' <param name="decr">The value that is subtracted from <paramref name="util"/> to get the fraction f.</param>
    ''' <param name="hiVal">Value when f = 1.0.</param>
    ''' <param name="loVal">Value when f = 0.0.</param>
    ''' <returns>The interpolated value.</returns>
    Private Shared Function ComputeInterpolate(util As Double, decr As Double, hiVal As Double, loVal As Double) As Double
        ' (util - decr) / 0.25 is the position within the quarter: 0 at its start and 1 at its
        ' end.
        Return (((util - decr) / 0.25) * (hiVal - loVal)) + loVal
    End Function

    Private Sub me_ChangingStartFailureMTTR(sender As FossilGeneratorSpec, args As ModifyingValueEventArgs(Of IDistribution)) Handles Me.ChangingStartFailureMTTR
        ' Custom distributions are rejected for the start failure MTTR. Other distributions
        ' pass here and are checked later by CheckStartFailureMTTR.
        If Not UtilFuncs.IsACustomDistribution(args.NewValue) Then Return
        args.CancelWithReason(MakeRejectChangingString(sender, args, "Start Failure MTTR"), LogCategories.Error)
    End Sub

    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' Each tag written here is the key Deserialize reads back.
        into.AddDouble(STRT_TIME_TAG, Me._startupTime)

        ' Written even when the distribution is Nothing; Deserialize reads the same tag back.
        into.AddObject(STRT_FAIL_MTTR_TAG, Me._startMTTRDist)

        into.AddObject(EFF_VALS_TAG, myEffPerfVals)
        into.AddObject(FUEL_USE_VALS_TAG, myFuelUsePerfVals)

        ' An empty list is not written, and Deserialize supplies an empty list when the tag is
        ' absent.
        If Not myStartProbs.IsNullOrEmpty() Then
            into.AddObject(STRT_PROBS_TAG, myStartProbs)
        End If

        into.AddDouble(REC_HEAT_RATE_TAG, Me._recHeatRate)

        Return errLog
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' A missing tag yields 0 here, not the 10 second default the constructors use.
        Me._startupTime = ExtractDouble(from, STRT_TIME_TAG, 0.0, errLog, Me.StringID, "")
        Me._recHeatRate = ExtractDouble(from, REC_HEAT_RATE_TAG, 0.0, errLog, Me.StringID, "")
        Me._startMTTRDist = ExtractObject(Of IDistribution)(from, STRT_FAIL_MTTR_TAG, Me.StringID)

        'Backwards compatibility to account for uncv inserted for new gen specs, but file still in older format.
        Dim noUncVers As New Version(1, 1, 860, 0)
        ' Archives written by app versions up to noUncVers lack the 0% load entry at index 0.
        ' It is inserted below so that index i again stands for i * 25% of capacity.
        Dim backCompat As Boolean = forAppVersion <= noUncVers

        Dim eff = ExtractObject(Of IEnumerable(Of Double))(from, EFF_VALS_TAG, Me.StringID)
        ' Events are suspended around the rebuild because the AddingItem and RemovingItem
        ' handlers cancel any change in the length of this list, and the Clear, CopyTo and
        ' Insert here change it on purpose.
        Me.myEffPerfVals.SuspendEvents()
        Me.myEffPerfVals.Clear()
        eff.CopyTo(Me.myEffPerfVals)
        If backCompat Then
            ' Efficiency at 0% load is taken as 0.
            Me.myEffPerfVals.Insert(0, 0)
        End If
        Me.myEffPerfVals.ResumeEvents()

        Dim use = ExtractObject(Of IEnumerable(Of Double))(from, FUEL_USE_VALS_TAG, Me.StringID)
        Me.myFuelUsePerfVals.SuspendEvents()
        Me.myFuelUsePerfVals.Clear()
        use.CopyTo(Me.myFuelUsePerfVals)
        If backCompat Then
            ' The argument is evaluated before the insert, so Extrapolate0 reads the old 25%
            ' and 50% entries. For example, 0.3 and 0.5 give 0.1 at 0% load.
            Me.myFuelUsePerfVals.Insert(0, Extrapolate0(Me.myFuelUsePerfVals))
        End If
        Me.myFuelUsePerfVals.ResumeEvents()

        ' A missing tag yields an empty list, which CheckHasStartProbabilities then reports.
        ' Serialize omits the tag exactly when the list is empty, so such a spec reads back
        ' unchanged.
        Dim prob = ExtractObject(Of IEnumerable(Of Double))(from, STRT_PROBS_TAG, New List(Of Double), Nothing, Me.StringID, "")
        Me.myStartProbs.SuspendEvents()
        Me.myStartProbs.Clear()
        ' Start probabilities get no backward-compatibility shift because their index is the
        ' attempt number, not a load quartile.
        prob.CopyTo(Me.myStartProbs)
        Me.myStartProbs.ResumeEvents()

        Return errLog
    End Function

#End Region 'Methods
End Class
