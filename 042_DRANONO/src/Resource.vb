''' <summary>
''' A resource (fuel, manpower, floor space...) that the suboptions in use draw on. Its internal
''' evaluation adds up, for every period of the timeframe, what the suboption in use on each option's
''' roadmap draws from it; the limits and objectives of its response data say how much is available.
''' </summary>
<TypeName("resource")>
Public MustInherit Class Resource
    Inherits ResponseFunction

    ''' <summary>
    ''' Evaluates the resource's use under the given roadmaps. The period value of each period of the
    ''' timeframe is the sum, over the roadmaps, of the effect on this resource of the suboption in use
    ''' at the period's start, for the implementation date that began that suboption's range; the
    ''' cumulative values are the running sums and the single value is the total.
    ''' </summary>
    Public Overloads Function Evaluate(Of TechOptT As TechnologyOption, SuboptT As TechnologySuboption)(
            roadmaps As Common.Collections.IReadOnlyDictionary(Of TechOptT, IReadOnlyDateRangeMap(Of SuboptT))) As Response
        Dim dateRanges = myTimeProvider.EnumerateTimeframeRanges()
        Dim cumulMap As New DateRangeMap(Of Double)(dateRanges.Count, True)
        Dim periodMap As New DateRangeMap(Of Double)(dateRanges.Count, True)

        Dim total As Double = 0
        For Each period As DateRange In dateRanges
            Dim use As Double = 0
            For Each roadmap In roadmaps
                Dim entry = roadmap.Value.FindMapEntry(period.Lower)
                If entry.Key Is Nothing OrElse entry.Value Is Nothing Then Continue For
                Dim effs = entry.Value.ResourceEffects(Me)
                If effs IsNot Nothing Then use += effs.Effect(entry.Key.Lower, period.Lower)
            Next
            periodMap.AddLastNoConflict(period, use, False)
            total += use
            cumulMap.AddLastNoConflict(period, total, False)
        Next

        Return New Response(cumulMap, periodMap, total)
    End Function

    Protected Sub New(owner As IEntity, timeProvider As ITimeframeProvider,
                      name As String,
                      Optional units As String = "",
                      Optional impType As ImprovementType = ImprovementType.MINIMIZE,
                      Optional usePeriodResps As Boolean = True,
                      Optional useCumulativeResps As Boolean = False,
                      Optional useSingleValResps As Boolean = False,
                      Optional evalMode As EvaluationModeEnum = EvaluationModeEnum.Internal)
        MyBase.New(owner, timeProvider, name, units, impType, usePeriodResps,
                   useCumulativeResps, useSingleValResps, evalMode)
    End Sub

    Protected Sub New(copy As Resource, forOwner As IEntity, forTmProvider As ITimeframeProvider,
                      Optional copyUID As Boolean = True)
        MyBase.New(copy, forOwner, forTmProvider, copyUID)
    End Sub

End Class
