Imports System.Threading.Tasks

Public Class TimeFrameTests
    <Fact>
    Public Sub ABackwardRangeUnderOneUnitIsCounted() ' toDate five days before fromDate, in months
        Dim fromDate As New Date(2020, 1, 10), toDate As New Date(2020, 1, 5)
        Dim counts = Task.Run(Function() {
            RENDAVAN.TimeframeInformation.NumIncrements(fromDate, toDate, RENDAVAN.TimeframeInformation.Units.Months, False),
            DRANONO.TimeframeProviderHelper.NumTimeIntervals(fromDate, toDate, Common.Time.TimeAccumulation.Units.Months, False)})
        Assert.True(counts.Wait(10000), "the count does not end")
        Assert.Equal({0, 0}, counts.Result)
    End Sub

    <Fact>
    Public Sub AMonthlyFrameFromThe31stKeepsItsDay() ' dates and ranges agree with the end date, 30 Apr
        Dim start As New Date(2021, 1, 31), months = Common.Time.TimeAccumulation.Units.Months
        Assert.Equal({start, New Date(2021, 2, 28), New Date(2021, 3, 31)}, DRANONO.TimeframeProviderHelper.EnumerateTimeframe(start, New Date(2021, 4, 30), months, 3))
        Assert.Equal(New Date(2021, 3, 31), DRANONO.TimeframeProviderHelper.EnumerateTimeframeRanges(start, New Date(2021, 4, 30), months, 3)(2).Lower)
    End Sub

    <Fact>
    Public Sub AMonthlyBoundaryAfterFebruaryIsItsOwnLastValidDate()
        Dim start As New Date(2021, 1, 31), d As New Date(2021, 3, 31)
        Assert.Equal(d, DRANONO.TimeframeProviderHelper.LastValidDate(d, start, Common.Time.TimeAccumulation.Units.Months))
    End Sub

    <Fact>
    Public Sub TheSingleObjectiveOptimizerClonesForTheGivenSystem() ' as a run clones it against the system's copy
        Dim sos As New DRANONO.SystemOfSystems(), other As New DRANONO.SystemOfSystems()
        Dim copy = DirectCast(New DRANONO.SOLLENIXFlatSOSOSOptimizer(sos).Clone(other, False), DRANONO.SOLLENIXFlatSOSOSOptimizer)
        Assert.Same(other, copy.SystemOfSystems)
        Assert.Same(other, copy.AllData.SystemOfSystems)
    End Sub

    ' A suboption type with matrices of its own: a change of its model's time units reaches the update that moves them
    ' (the outer timeframe's handler moved the constraint matrices alone).
    <Fact>
    Public Sub AModelUnitChangeReachesTheSuboptionsMatrixUpdate()
        Dim sos As New DRANONO.SystemOfSystems(), mdl As New DRANONO.Model(sos, "Site") : sos.Models.Add(mdl)
        Dim opt As New DRANONO.ModelTechnologyOption(mdl, "Radar") : mdl.LocalTechnologyOptions.Add(opt)
        Dim up As New OwnMatrices(opt, mdl) : opt.ModelSuboptions.Add(up)
        Dim months = Common.Time.TimeAccumulation.Units.Months
        mdl.TimeUnits = If(mdl.TimeUnits = months, Common.Time.TimeAccumulation.Units.Years, months)
        Assert.Equal(1, up.UnitChanges)
    End Sub

    ' A copied effect map or matrix keeps its defaults, the effects of every date without an entry.
    <Fact>
    Public Sub ACopiedEffectMapKeepsItsDefaultEffects()
        Dim sos As New DRANONO.SystemOfSystems(), mdl As New DRANONO.Model(sos, "Site") : sos.Models.Add(mdl)
        Dim opt As New DRANONO.ModelTechnologyOption(mdl, "Radar") : mdl.LocalTechnologyOptions.Add(opt)
        Dim up As New OwnMatrices(opt, mdl) : opt.ModelSuboptions.Add(up)
        Dim dates = up.InnerTimeProvider.EnumerateTimeframe()
        Assert.Equal({5.0, 1.0, 2.0, 3.0}, up.CopiedDefaults(dates(0), dates(1)))
    End Sub

    Private Class OwnMatrices : Inherits DRANONO.ModelTechnologySuboption
        Public UnitChanges As Integer
        Public Sub New(opt As DRANONO.ModelTechnologyOption, mdl As DRANONO.Model)
            MyBase.New(opt, mdl, "Own")
        End Sub
        Protected Overrides Sub UpdateAllMatrixEffectsForUnitChange(oldUnits As Common.Time.TimeAccumulation.Units, undos As Common.Undoing.IUndoPack)
            UnitChanges += 1 : MyBase.UpdateAllMatrixEffectsForUnitChange(oldUnits, undos)
        End Sub
        Public Function CopiedDefaults(d0 As Date, d1 As Date) As Double() ' of a map made with default 5 and a matrix with 1, 2, 3
            Dim map = New EffectMapImpl(Of DRANONO.Constraint, Double)(Nothing, Me, 5).Clone()
            Dim mtx = New EffectMatrixImpl(Of DRANONO.Constraint, Double)(Nothing, Me, 1, 2, 3).Clone()
            Return {map.Effect(d0, d0), mtx.ImplementationEffect(d0, d0), mtx.SustainmentEffect(d0, d0), mtx.SalvageEffect(d0, d1)}
        End Function
    End Class
End Class
