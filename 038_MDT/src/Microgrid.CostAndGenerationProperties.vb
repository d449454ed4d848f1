Imports System.ComponentModel
Imports System.Reflection
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util.UtilFuncs
Imports DRANONO

Partial Class Microgrid
    Inherits Model

#Region "Attributes"

#End Region 'Attributes

#Region "Properties"

    ''' <summary>
    ''' Gets the display description of the spinning reserve.
    ''' </summary>
    Public Shared ReadOnly Property SpinningReserveDescription As String
        Get
            Return GetDisplayValue(GetType(Microgrid), SPIN_RESERVE_TAG)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the minimum allowable number of fossil generators that must be running at any time on this microgrid if possible.
    ''' </summary>
    <EventAffiliatedValue>
    <Description("The minimum allowable number of fossil generators that must be running at any time on this microgrid if possible.")>
    Public Property MinRunningFossilGenerators As UInteger
        Get
            Return _minRunningFossilGens
        End Get
        Set(ByVal value As UInteger)
            ' A plain assignment also goes through the undoable path, using a fresh UndoPack.
            ' It gets the same same-value check and raises the same events as the indexed
            ' setter.
            Me.MinRunningFossilGenerators(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the display description of the minimum running fossil generators.
    ''' </summary>
    Public Shared ReadOnly Property MinRunningFossilGeneratorsDescription As String
        Get
            ' The lookup is by this string, so renaming the property means changing the string
            ' too.
            Return GetDisplayValue(GetType(Microgrid), "MinRunningFossilGenerators")
        End Get
    End Property

    ''' <summary>
    ''' Gets the load tiers used by the busses of this microgrid
    ''' </summary>
    ''' <param name="includeDesignOptions">Whether the busses of the design options are included</param>
    Public ReadOnly Property UsedLoadTiers(Optional ByVal includeDesignOptions As Boolean = False) As Common.Collections.IReadOnlyCollection(Of LoadTier)
        Get
            ' With no Driver instance this returns Nothing rather than an empty collection, so
            ' callers must test for Nothing.
            If Driver.INSTANCE Is Nothing Then Return Nothing

            ' The set is sized to the driver's total tier count, the most it could hold. The
            ' same set is passed to every GetUsedLoadTiers call, so tiers from all busses
            ' gather into one collection.
            Dim tiers As New UIDHashSet(Of LoadTier)(Driver.INSTANCE.LoadTiers.Count)
            For Each gridBus As Bus In Busses
                GetUsedLoadTiers(gridBus.LoadSections, tiers)
            Next
            ' Design option busses are included only on request; the default covers the grid's
            ' own busses only.
            If includeDesignOptions Then
                For Each opt As MicrogridDesignOption In DesignOptions
                    For Each busOpt As BusDesignOption In opt.BusOptions
                        GetUsedLoadTiers(busOpt.LoadSections, tiers)
                    Next
                Next
            End If
            ' The set is returned directly, typed as a read-only collection.
            Return tiers
        End Get
    End Property

    ''' <summary>
    ''' Gets the total cost of all non-variable assets and components of this microgrid
    ''' </summary>
    <Description("The total cost of all non-variable assets and components of this microgrid")>
    Public ReadOnly Property FixedCost As Decimal
        Get
            ' Cost is kept in Decimal, so adding many item costs does not pick up binary
            ' rounding error the way the Double totals can.
            Dim cost As Decimal = 0
            cost += ComputeTotalCapitalCost(Transformers)
            cost += ComputeTotalCapitalCost(DieselTanks)
            cost += ComputeTotalCapitalCost(PropaneTanks)
            cost += ComputeTotalCapitalLineCost(Lines)
            cost += ComputeTotalCapitalCost(Switches)
            ' Design option costs are included in this total, while FixedVolume and
            ' FixedWeight sum busses only. Enumerable.Sum returns 0 for an empty sequence, so
            ' a grid with no busses or design options adds nothing here.
            cost += myBusses.Sum(Function(b) b.FixedCost)

            cost += myDesOpts.Sum(Function(mdo) mdo.FixedCost)

            Return cost
        End Get
    End Property

    ''' <summary>
    ''' Gets the display description of the fixed cost.
    ''' </summary>
    Public Shared ReadOnly Property FixedCostDescription As String
        Get
            ' The lookup is by name, so this string must follow any rename of FixedCost.
            Return GetDisplayValue(GetType(Microgrid), "FixedCost")
        End Get
    End Property

    ''' <summary>
    ''' Gets the total volume of all non-variable assets and components of this microgrid
    ''' </summary>
    <Description("The total volume of all non-variable assets and components of this microgrid")>
    Public ReadOnly Property FixedVolume As Double
        Get
            Dim volume As Double = 0
            volume += ComputeFixedVolume(Transformers)
            volume += ComputeFixedVolume(DieselTanks)
            volume += ComputeFixedVolume(PropaneTanks)
            volume += ComputeFixedLineVolume(Lines)
            volume += ComputeFixedVolume(Switches)
            ' Only busses are summed here; design options do not add to the volume total.
            volume += Busses.Sum(Function(b) b.FixedVolume)

            Return volume
        End Get
    End Property

    ''' <summary>
    ''' Gets the display description of the fixed volume.
    ''' </summary>
    Public Shared ReadOnly Property FixedVolumeDescription As String
        Get
            Return GetDisplayValue(GetType(Microgrid), "FixedVolume")
        End Get
    End Property

    ''' <summary>
    ''' Gets the total weight of all non-variable assets and components of this microgrid
    ''' </summary>
    <Description("The total weight of all non-variable assets and components of this microgrid")>
    Public ReadOnly Property FixedWeight As Double
        Get
            Dim Weight As Double = 0
            Weight += ComputeFixedWeight(Transformers)
            Weight += ComputeFixedWeight(DieselTanks)
            Weight += ComputeFixedWeight(PropaneTanks)
            Weight += ComputeFixedLineWeight(Lines)
            Weight += ComputeFixedWeight(Switches)
            ' Only busses are summed here; design options do not add to the weight total.
            Weight += Busses.Sum(Function(b) b.FixedWeight)

            Return Weight
        End Get
    End Property

    ''' <summary>
    ''' Gets the display description of the fixed weight.
    ''' </summary>
    Public Shared ReadOnly Property FixedWeightDescription As String
        Get
            Return GetDisplayValue(GetType(Microgrid), "FixedWeight")
        End Get
    End Property

    ''' <summary>
    ''' Gets the total amount of diesel generation on this grid that is not subject to modification by the model.
    ''' </summary>
    <Description("The total amount of diesel generation on this grid that is not subject to modification by the model.")>
    Public ReadOnly Property FixedDieselGeneration() As Double
        Get
            ' Fixed generation on busses and on design options are added together. An empty
            ' list contributes 0.
            Return myBusses.Sum(Function(b) b.FixedDieselGeneration) + myDesOpts.Sum(Function(mdo) mdo.FixedDieselGeneration)
        End Get
    End Property

    ''' <summary>
    ''' Gets the display description of the fixed diesel generation.
    ''' </summary>
    Public Shared ReadOnly Property FixedDieselGenerationDescription As String
        Get
            Return GetDisplayValue(GetType(Microgrid), "FixedDieselGeneration")
        End Get
    End Property

    ''' <summary>
    ''' Gets the maximum amount of diesel generation that this grid could contain depending on variable selections.
    ''' </summary>
    <Description("The maximum amount of diesel generation that this grid could contain depending on variable selections.")>
    Public ReadOnly Property MaxPossibleDieselGeneration() As Double
        Get
            ' This is the sum of each item's own maximum. For example, busses at 100 and 50
            ' plus a design option at 25 give 175. Empty bus or option lists add 0.
            Return myBusses.Sum(Function(b) b.MaxPossibleDieselGeneration) + myDesOpts.Sum(Function(mdo) mdo.MaxPossibleDieselGeneration)
        End Get
    End Property

    ''' <summary>
    ''' Gets the display description of the maximum possible diesel generation.
    ''' </summary>
    Public Shared ReadOnly Property MaxPossibleDieselGenerationDescription As String
        Get
            Return GetDisplayValue(GetType(Microgrid), "MaxPossibleDieselGeneration")
        End Get
    End Property

    ''' <summary>
    ''' Gets the minimum amount of diesel generation that this grid could contain depending on variable selections.
    ''' </summary>
    <Description("The minimum amount of diesel generation that this grid could contain depending on variable selections.")>
    Public ReadOnly Property MinPossibleDieselGeneration() As Double
        Get
            ' This is the sum of each item's own minimum. Empty bus or option lists add 0.
            Return myBusses.Sum(Function(b) b.MinPossibleDieselGeneration) + myDesOpts.Sum(Function(mdo) mdo.MinPossibleDieselGeneration)
        End Get
    End Property

    ''' <summary>
    ''' Gets the display description of the minimum possible diesel generation.
    ''' </summary>
    Public Shared ReadOnly Property MinPossibleDieselGenerationDescription As String
        Get
            Return GetDisplayValue(GetType(Microgrid), "MinPossibleDieselGeneration")
        End Get
    End Property

    ''' <summary>
    ''' Gets the total amount of natural gas generation on this grid that is not subject to modification by the model.
    ''' </summary>
    <Description("The total amount of natural gas generation on this grid that is not subject to modification by the model.")>
    Public ReadOnly Property FixedNaturalGasGeneration() As Double
        Get
            Return myBusses.Sum(Function(b) b.FixedNaturalGasGeneration) + myDesOpts.Sum(Function(mdo) mdo.FixedNaturalGasGeneration)
        End Get
    End Property

    ''' <summary>
    ''' Gets the display description of the fixed natural gas generation.
    ''' </summary>
    Public Shared ReadOnly Property FixedNaturalGasGenerationDescription As String
        Get
            Return GetDisplayValue(GetType(Microgrid), "FixedNaturalGasGeneration")
        End Get
    End Property

    ''' <summary>
    ''' Gets the maximum amount of natural gas generation that this grid could contain depending on variable selections.
    ''' </summary>
    <Description("The maximum amount of natural gas generation that this grid could contain depending on variable selections.")>
    Public ReadOnly Property MaxPossibleNaturalGasGeneration() As Double
        Get
            Return myBusses.Sum(Function(b) b.MaxPossibleNaturalGasGeneration) + myDesOpts.Sum(Function(mdo) mdo.MaxPossibleNaturalGasGeneration)
        End Get
    End Property

    ''' <summary>
    ''' Gets the display description of the maximum possible natural gas generation.
    ''' </summary>
    Public Shared ReadOnly Property MaxPossibleNaturalGasGenerationDescription As String
        Get
            Return GetDisplayValue(GetType(Microgrid), "MaxPossibleNaturalGasGeneration")
        End Get
    End Property

    ''' <summary>
    ''' Gets the minimum amount of natural gas generation that this grid could contain depending on variable selections.
    ''' </summary>
    <Description("The minimum amount of natural gas generation that this grid could contain depending on variable selections.")>
    Public ReadOnly Property MinPossibleNaturalGasGeneration() As Double
        Get
            Return myBusses.Sum(Function(b) b.MinPossibleNaturalGasGeneration) + myDesOpts.Sum(Function(mdo) mdo.MinPossibleNaturalGasGeneration)
        End Get
    End Property

    ''' <summary>
    ''' Gets the display description of the minimum possible natural gas generation.
    ''' </summary>
    Public Shared ReadOnly Property MinPossibleNaturalGasGenerationDescription As String
        Get
            Return GetDisplayValue(GetType(Microgrid), "MinPossibleNaturalGasGeneration")
        End Get
    End Property

    ''' <summary>
    ''' Gets the total amount of propane generation on this grid that is not subject to modification by the model.
    ''' </summary>
    <Description("The total amount of propane generation on this grid that is not subject to modification by the model.")>
    Public ReadOnly Property FixedPropaneGeneration() As Double
        Get
            Return myBusses.Sum(Function(b) b.FixedPropaneGeneration) + myDesOpts.Sum(Function(mdo) mdo.FixedPropaneGeneration)
        End Get
    End Property

    ''' <summary>
    ''' Gets the display description of the fixed propane generation.
    ''' </summary>
    Public Shared ReadOnly Property FixedPropaneGenerationDescription As String
        Get
            Return GetDisplayValue(GetType(Microgrid), "FixedPropaneGeneration")
        End Get
    End Property

    ''' <summary>
    ''' Gets the maximum amount of propane generation that this grid could contain depending on variable selections.
    ''' </summary>
    <Description("The maximum amount of propane generation that this grid could contain depending on variable selections.")>
    Public ReadOnly Property MaxPossiblePropaneGeneration() As Double
        Get
            Return myBusses.Sum(Function(b) b.MaxPossiblePropaneGeneration) + myDesOpts.Sum(Function(mdo) mdo.MaxPossiblePropaneGeneration)
        End Get
    End Property

    ''' <summary>
    ''' Gets the display description of the maximum possible propane generation.
    ''' </summary>
    Public Shared ReadOnly Property MaxPossiblePropaneGenerationDescription As String
        Get
            Return GetDisplayValue(GetType(Microgrid), "MaxPossiblePropaneGeneration")
        End Get
    End Property

    ''' <summary>
    ''' Gets the minimum amount of propane generation that this grid could contain depending on variable selections.
    ''' </summary>
    <Description("The minimum amount of propane generation that this grid could contain depending on variable selections.")>
    Public ReadOnly Property MinPossiblePropaneGeneration() As Double
        Get
            Return myBusses.Sum(Function(b) b.MinPossiblePropaneGeneration) + myDesOpts.Sum(Function(mdo) mdo.MinPossiblePropaneGeneration)
        End Get
    End Property

    ''' <summary>
    ''' Gets the display description of the minimum possible propane generation.
    ''' </summary>
    Public Shared ReadOnly Property MinPossiblePropaneGenerationDescription As String
        Get
            Return GetDisplayValue(GetType(Microgrid), "MinPossiblePropaneGeneration")
        End Get
    End Property

    ''' <summary>
    ''' Gets the total amount of solar generation on this grid that is not subject to modification by the model.
    ''' </summary>
    <Description("The total amount of solar generation on this grid that is not subject to modification by the model.")>
    Public ReadOnly Property FixedSolarGeneration() As Double
        Get
            Return myBusses.Sum(Function(b) b.FixedSolarGeneration) + myDesOpts.Sum(Function(mdo) mdo.FixedSolarGeneration)
        End Get
    End Property

    ''' <summary>
    ''' Gets the display description of the fixed solar generation.
    ''' </summary>
    Public Shared ReadOnly Property FixedSolarGenerationDescription As String
        Get
            Return GetDisplayValue(GetType(Microgrid), "FixedSolarGeneration")
        End Get
    End Property

    ''' <summary>
    ''' Gets the maximum amount of solar generation that this grid could contain depending on variable selections.
    ''' </summary>
    <Description("The maximum amount of solar generation that this grid could contain depending on variable selections.")>
    Public ReadOnly Property MaxPossibleSolarGeneration() As Double
        Get
            Return myBusses.Sum(Function(b) b.MaxPossibleSolarGeneration) + myDesOpts.Sum(Function(mdo) mdo.MaxPossibleSolarGeneration)
        End Get
    End Property

    ''' <summary>
    ''' Gets the display description of the maximum possible solar generation.
    ''' </summary>
    Public Shared ReadOnly Property MaxPossibleSolarGenerationDescription As String
        Get
            Return GetDisplayValue(GetType(Microgrid), "MaxPossibleSolarGeneration")
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

#Region "Change Values"

    ''' <summary>
    ''' Used to change the spinning reserve by committing the change.
    ''' </summary>
    ''' <param name="undos">The undo stack to add the change to</param>
    ''' <value>The new value to change to</value>
    Public WriteOnly Property SpinningReserve(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' Comparing against the current value first means assigning the same value records
            ' no undo step and raises no changing or changed events. For a Double this is
            ' exact equality, so a value that differs only by rounding still counts as a
            ' change.
            If value = SpinningReserve Then Return

            ' The arguments are evaluated before the call, so BuildChangeDescription still
            ' reads the old SpinningReserve. The description always pairs the old value with
            ' the new one. The new value is applied through ResetSpinningReserve, which is
            ' passed in as the apply action.
            MyBase.UndoManager.ExecuteUndoablePropertyChange(Of Microgrid, Double)(Me, StringID, SPIN_RESERVE_TAG, _spinReserve, value,
                                                                                   (Sub(v)
                                                                                        Me.ResetSpinningReserve(v)
                                                                                    End Sub),
                                                                                   ChangingSpinningReserveEvent, AfterChangingSpinningReserveEvent,
                                                                                   ChangedSpinningReserveEvent, ChangeSpinningReserveCanceledEvent,
                                                                                   Sub(s) MyBase.RaisePropertyChanged(s),
                                                                                   SPIN_RES_PROP, "Spinning Reserve",
                                                                                   Common.Undoing.UtilFuncs.BuildChangeDescription("spinning reserve", TypeName, SpinningReserve, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Used to change the minimum number of running fossil generators by committing the change.
    ''' </summary>
    ''' <param name="undos">The undo stack to add the change to</param>
    ''' <value>The new value to change to</value>
    Public WriteOnly Property MinRunningFossilGenerators(ByVal undos As IUndoPack) As UInteger
        Set(ByVal value As UInteger)
            ' An equal value returns without recording an undo step or raising events.
            If value = MinRunningFossilGenerators Then Return

            ' BuildChangeDescription reads the old value because arguments are evaluated
            ' before the change is applied. The property-name string must match this
            ' property's name.
            MyBase.UndoManager.ExecuteUndoablePropertyChange(Of Microgrid, UInteger)(Me, StringID, "MinRunningFossilGenerators", _minRunningFossilGens, value,
                                                                                     (Sub(v)
                                                                                          Me.ResetMinRunningFossilGenerators(v)
                                                                                      End Sub),
                                                                                     ChangingMinRunningFossilGeneratorsEvent, AfterChangingMinRunningFossilGeneratorsEvent,
                                                                                     ChangedMinRunningFossilGeneratorsEvent, ChangeMinRunningFossilGeneratorsCanceledEvent,
                                                                                     Sub(s) MyBase.RaisePropertyChanged(s),
                                                                                     MIN_RUN_FOS_GEN_PROP, "Minimum Running Fossil Generators",
                                                                                     Common.Undoing.UtilFuncs.BuildChangeDescription("minimum running fossil generators", TypeName, MinRunningFossilGenerators, value), undos, Nothing, True)
        End Set
    End Property

#End Region 'Change Values

#Region "Checks"

    ''' <summary>
    ''' Runs checks on the value of the spinning reserve and logs any issues
    ''' </summary>
    ''' <param name="errLog">The log to add any errors to</param>
    Public Overridable Function CheckSpinningReserve(Optional ByVal errLog As Log = Nothing) As Log
        ' This checks the stored value with the same rules TestSpinningReserve applies to a
        ' proposed value.
        Return TestSpinningReserve(_spinReserve, errLog)
    End Function

    ''' <summary>
    ''' Runs check on a proposed value for a spinning reserve and logs any issues
    ''' </summary>
    ''' <param name="potential">The proposed value to test</param>
    ''' <param name="errLog">The log to add any errors to</param>
    Public Overridable Function TestSpinningReserve(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        ' The number passed to AddEntryIf is the key LOGENTMGR uses to link this call to its
        ' log entry, so each number must stay unique and unchanged. The same errLog is
        ' returned, so several checks can add to one log.
        ValidateLog(errLog)

        'test for validity and log entries as necessary
        If potential < 0 Then LOGENTMGR.AddEntryIf(ERRS.SPIN_RESERVE_LT_0, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString())
        ' A reserve of exactly 1 gets its own entry, separate from values above 1. Any value
        ' from 0 up to but not including 1 adds nothing. For example, 0.15 adds nothing, -0.1
        ' adds entry 6, 1.0 adds entry 7 and 1.2 adds entry 8.
        If potential = 1 Then LOGENTMGR.AddEntryIf(ERRS.SPIN_RESERVE_EQ_1, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString())
        If potential > 1 Then LOGENTMGR.AddEntryIf(ERRS.SPIN_RESERVE_GT_1, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString())

        'return the log
        Return errLog
    End Function

    ''' <summary>
    ''' Checks the number of running fossil generators in the current structure to see if it matches the minimum requirement of the microgrid
    ''' </summary>
    ''' <param name="errLog">The log to report any errors to</param>
    ''' <returns>Log</returns>
    Public Overridable Function CheckMinRunningFossilGenerators(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        'get the total number of running fossil generators in the current structure
        Dim fosGenCount As Integer = 0
        ' Generators are counted on every bus and on every bus of every design option
        ' together. The total covers all design options at once, not a single chosen one.
        For Each gridBus In myBusses
            fosGenCount += gridBus.NumberNonNullFossilGenerators
        Next
        For Each opt In myDesOpts
            For Each busOpt In opt.BusOptions
                fosGenCount += busOpt.NumberNonNullFossilGenerators
            Next
        Next

        'check for issues
        If fosGenCount < _minRunningFossilGens Then _
            LOGENTMGR.AddEntryIf(ERRS.TOO_FEW_FOSSIL_GENS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()), fosGenCount, _minRunningFossilGens)

        'check if there are fewer aggressive constraints than assets that were added
        Dim offTime = FindFossilOffTimeMetric()
        ' The shortfall check above compares an Integer count with a UInteger minimum, which
        ' VB widens to Long, so neither side can overflow or wrap. For example, 2 generators
        ' against a minimum of 3 logs entry 9 with 2 and 3. Entry 10 is added only when
        ' FindFossilOffTimeMetric returns a metric whose improvement type is MAXIMIZE while a
        ' minimum above 0 is set. No metric means no entry.
        If offTime IsNot Nothing AndAlso offTime.ImprovementType = ImprovementType.MAXIMIZE AndAlso MinRunningFossilGenerators > 0 Then _
            LOGENTMGR.AddEntryIf(ERRS.MIN_GENS_NON_ZERO_WITH_FOSSIL_OFF_METRIC, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()), _minRunningFossilGens)

        'return the log
        Return errLog
    End Function

#End Region 'Checks

#End Region 'Methods

End Class
