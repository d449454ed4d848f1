' Builds and copies an evaluator and keeps its visitation statistics: how often each technology
' suboption, each pair of suboptions and each response function was seen feasible versus
' infeasible. Both constructors set up the indirect and direct evaluation helpers and three count
' maps whose values pair a feasible counter (First) with an infeasible counter (Second). The
' update methods lock a map only while finding or adding its entry, which guards against
' concurrent callers. Two change handlers veto edits to the batch and statistics-tracking flags
' when their tests report errors.
Imports DRANONO.DateUtility
Imports DRANONO.GlobalUtility
Imports DRANONO.UnitsNet
Imports DRANONO.UnitsNet.Units
Imports DRANONO.UnitsNetUtility
Imports DRANONO.FcnUtility
Imports System.Threading
Imports DRANONO.QueryUtil
Imports DRANONO.EnumUtil
Imports Common.Databinding
Imports Common.Collections
Imports Common.Undoing
Imports Common.Reflection
Imports Common.Entities
Imports Common.Events
Imports DRANONO.PerObjectiveOptimization
Imports Common.Progress
Imports Common.Time
Imports Common.Util
Imports Common.Exceptions
Imports Common.Line
Imports Common.Line.LinqUtility
Imports Common.Logging
Imports Common.Identified

Partial Public MustInherit Class Evaluator

    Inherits Common.Entities.Entity

    ''' <summary>
    ''' Signature for handlers told when an evaluation starts; the end delegate below has the same
    ''' shape, and both pass the evaluator and the upgrade configuration in use.
    ''' </summary>
    Public Delegate Sub OnEvaluationBeginEventHandler(ByVal sender As Evaluator, ByVal config As SOSUpgradeConfiguration)
    Public Delegate Sub OnEvaluationEndEventHandler(ByVal sender As Evaluator, ByVal config As SOSUpgradeConfiguration)

    '* Am I a batch evaluator or an interactive evaluator?
    Private _isBatchEval As Boolean = False

    '* How many State-requesting Evaluators are working on their analyses right now?
    Private _evalsInProgress As Integer = 0
    ''' <summary>
    ''' Count of finished evaluations; like the in-progress count and the internal ID, a copy takes
    ''' its value from the source.
    ''' </summary>
    Private _evalsComplete As Integer = 0
    '* Want an internal ID
    Private _evalNum As Integer = 0

    ''' <summary>
    ''' For the Visitation Statistics: turned to False while I am evaluating so that I don't double count a technology option
    ''' feasibility information.
    ''' </summary>
    Private _trackVisStats As Boolean = True

    '* Technology Suboption feasibility visitation statistics indexed by T's UID

    '* Response Function feasibility vs. infeasibility visitation statistics indexed by ResponseFunction UID

    '* Technology Suboption PAIR feasibility visitation statistics indexed by hashcode of the <T1: Technology :T1>< T2: Technology: T2> pair


    Protected Sub New(Optional ByVal name As String = "")
        MyBase.New(name, True, True)
        myIndirectHelper = New IndirectEvaluationHelper()
        myDirectHelper = New DirectEvaluationHelper()

        ' These capacities are only initial sizes. The pair map starts larger since the pairwise
        ' loop can add up to n(n-1)/2 keys for n entries.
        _subOptCtMap = New UIDDictionary(Of TechnologySuboption, Pair(Of CountAccumulator, CountAccumulator))(50)
        _subPairOptCtMap = New Dictionary(Of Integer, Pair(Of CountAccumulator, CountAccumulator))(500)
        _respFuncCtMap = New UIDDictionary(Of ResponseFunction, Pair(Of CountAccumulator, CountAccumulator))(50)

    End Sub

    ''' <summary>
    ''' Copies the helpers, flags and counters from the source. Each count map is recreated empty,
    ''' and only when the source has one, so the copy starts with no visitation history of its own.
    ''' </summary>
    Protected Sub New(ByVal copy As Evaluator, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, copyUID)
        myIndirectHelper = New IndirectEvaluationHelper(copy.myIndirectHelper)
        myDirectHelper = New DirectEvaluationHelper(copy.myDirectHelper)

        _isBatchEval = copy._isBatchEval
        _trackVisStats = copy._trackVisStats
        _evalNum = copy._evalNum

        _evalsInProgress = copy._evalsInProgress
        _evalsComplete = copy._evalsComplete

        If copy._subOptCtMap IsNot Nothing Then
            _subOptCtMap = New UIDDictionary(Of TechnologySuboption, Pair(Of CountAccumulator, CountAccumulator))(50)
        End If
        If copy._subPairOptCtMap IsNot Nothing Then
            _subPairOptCtMap = New Dictionary(Of Integer, Pair(Of CountAccumulator, CountAccumulator))(500)
        End If
        If copy._respFuncCtMap IsNot Nothing Then
            _respFuncCtMap = New UIDDictionary(Of ResponseFunction, Pair(Of CountAccumulator, CountAccumulator))(50)
        End If
    End Sub

    Public Class ParameterChangingEventArgs
        Inherits DirectEvaluationHelper.ParameterChangingEventArgs

        Public Sub New(ByVal copy As DirectEvaluationHelper.ParameterChangingEventArgs)
            MyBase.New(copy)
        End Sub
    End Class

    Public Class ParameterChangedEventArgs
        Inherits DirectEvaluationHelper.ParameterChangedEventArgs

        Public Sub New(ByVal copy As DirectEvaluationHelper.ParameterChangedEventArgs)
            MyBase.New(copy)
        End Sub
    End Class

    Public Class ParameterChangeCanceledEventArgs
        Inherits DirectEvaluationHelper.ParameterChangeCanceledEventArgs

        Public Sub New(ByVal copy As DirectEvaluationHelper.ParameterChangeCanceledEventArgs)
            MyBase.New(copy)
        End Sub
    End Class

    ''' <summary>
    ''' The event args are canceled when TestIsBatchEvaluator reports errors for the proposed value,
    ''' so the flag keeps its old value.
    ''' </summary>
    Private Sub me_ChangingIsBatchEvaluator(ByVal who As Evaluator, ByVal args As Common.Events.ModifyingValueEventArgs(Of Boolean)) Handles Me.ChangingIsBatchEvaluator

        If args.CancelIfErrors(TestIsBatchEvaluator(args.NewValue, Nothing)).Cancel Then Return

    End Sub

    ''' <summary>
    ''' Same veto as for the batch flag, using TestTrackVisitationStatistics on the proposed value.
    ''' </summary>
    Private Sub me_ChangingTrackVisitationStatistics(ByVal who As Evaluator, ByVal args As Common.Events.ModifyingValueEventArgs(Of Boolean)) Handles Me.ChangingTrackVisitationStatistics

        If args.CancelIfErrors(TestTrackVisitationStatistics(args.NewValue, Nothing)).Cancel Then Return

    End Sub

    ''' <summary>
    ''' Flattens all date-range maps into one indexed view. For every entry it bumps the suboption's
    ''' feasible or infeasible counter, then does the same for the entry's pairing with every later
    ''' entry. With three entries A, B and C, the pair loop visits (A,B), (A,C) and (B,C), so n
    ''' entries give n single counts and n(n-1)/2 pair counts. A suboption present in several ranges
    ''' is counted once per range.
    ''' </summary>
    Private Sub UpdateTechOptionVisitationStats(Of SuboptT As TechnologySuboption)(ByVal maps As IEnumerable(Of IReadOnlyDateRangeMap(Of SuboptT)), ByVal feasible As Boolean)

        '* Go update our visitation history container
        Dim v = MakeMultiListView(Of KeyValuePair(Of DateRange, SuboptT))(maps)
        Dim lastIdx = v.Count - 1
        Dim i As Integer = 0
        For Each s In v
            Dim t0 = s.Value
            Dim pr As Pair(Of CountAccumulator, CountAccumulator) = Nothing

            '* Use a lock to avoid a race condition
            SyncLock _subOptCtMap
                If Not _subOptCtMap.TryGetValue(t0, pr) Then
                    pr = New Pair(Of CountAccumulator, CountAccumulator)(New CountAccumulator(0), New CountAccumulator(0))
                    _subOptCtMap.Add(t0, pr)
                End If
            End SyncLock
            ' First holds feasible visits and Second infeasible ones. IIf evaluates both operands,
            ' which here are just existing accumulators.
            IIf(feasible, pr.First, pr.Second).Increment(1)

            ' Starting at i + 1 counts each unordered pair once; when i is the last index the loop
            ' does not run.
            For j = i + 1 To lastIdx
                Dim t1 = v(j).Value

                '* Use pairwise hashcodes for these guys
                Dim pairHash = PairwiseHashCode(t0, t1)
                pr = Nothing

                '* Use a lock to avoid a race condition
                SyncLock _subPairOptCtMap
                    If Not _subPairOptCtMap.TryGetValue(pairHash, pr) Then
                        pr = MakePair(New CountAccumulator(0), New CountAccumulator(0))
                        _subPairOptCtMap.Add(pairHash, pr)
                    End If
                End SyncLock

                IIf(feasible, pr.First, pr.Second).Increment(1)
            Next

            i += 1
        Next
    End Sub

    ''' <summary>
    ''' Counts, for each constraint response function, whether its value was fully feasible. Unlike
    ''' the suboption counts, both the feasibility test and the increment run inside the lock.
    ''' </summary>
    Private Sub UpdateResponseFuncVisitationStats(ByVal respSet As ResponseSet)

        For Each p In respSet.ConstraintResponses
            Dim pr As Pair(Of CountAccumulator, CountAccumulator) = Nothing

            '* Go update our visitation history container
            '* Use a lock to avoid a race condition
            SyncLock _respFuncCtMap
                Dim bFeas = p.Key.IsFullyFeasible(p.Value, True)
                If Not _respFuncCtMap.TryGetValue(p.Key, pr) Then
                    pr = New Pair(Of CountAccumulator, CountAccumulator)(New CountAccumulator(0), New CountAccumulator(0))
                    _respFuncCtMap.Add(p.Key, pr)
                End If
                IIf(bFeas, pr.First, pr.Second).Increment(1)
            End SyncLock

        Next
    End Sub



End Class
