' Searches a system of systems' technology option choices with a randomized coordinate sweep and
' records the best configuration found at each step. Setup caches the complete design space and
' builds a table holding each option variable's number of choices. It then starts from a
' warm-start file or a random choice vector, and evaluates, assesses and records that start as
' step 0. Each StepOne visits every variable in shuffled order and tries all its other choices. It
' keeps a choice only if fitness rises and, when hard limits exist, cumulative violation does not
' grow. Setup must run before StepOne, because it fills the design space, choice counts, random
' generator and current vector that StepOne reads.
Imports System.Collections.Generic
Imports Common.Collections
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Util

<TypeName("stackelberg enumerative system of systems solver")>
Public Class StackelbergEnumerativeSOSSolver : Inherits StackelbergEnumerativeSolver
    Implements ISOSSolver

#Region "Properties"

    ''' <inheritdocs cref="ISOSSolver.Evaluator"/>
    Private Property SOSEvaluator As SOSEvaluator

    ''' <summary>
    ''' Routes the interface setter through Evaluator, so the SOSEvaluator type check and change
    ''' notification still run.
    ''' </summary>
    Private Property ISOSSolver_Evaluator As SOSEvaluator Implements ISOSSolver.Evaluator
        Get
            Return SOSEvaluator
        End Get
        Set(value As SOSEvaluator)
            Evaluator = value
        End Set
    End Property

    ''' <inheritdoc/>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Holds one entry per recorded step, starting with the initial solution from Setup.
    ''' </summary>
    Public Overrides ReadOnly Property AllData As IterationDataSet
        Get
            Return _solutions
        End Get
    End Property

    Private _ftnsAssessor As SOSFitnessAssessor

    ''' <summary>
    ''' Stays Nothing until Setup runs; before then, every design-space request maps a fresh
    ''' complete design space.
    ''' </summary>
    Private _dSpace As DesignSpace

    Private _solutions As NewIterationDataSet

#End Region

#Region "Overridden methods"

    ''' <summary>
    ''' Only the recorded results are cleared; the step counter and current choice vector keep their
    ''' values.
    ''' </summary>
    Public Overrides Sub RemoveCurrentData()
        _solutions.Clear()
    End Sub

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New StackelbergEnumerativeSOSSolver(Me, copyUID)
    End Function

    ''' <inheritdoc/>
    Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
        Return New StackelbergEnumerativeSOSSolver(Me, forSOS, copyUID)
    End Function

    ''' <summary>
    ''' Base class implementation of ComputeSolutionSpaceSize does not apply to a
    ''' stackelberg type solver.
    ''' </summary>
    Public Overrides Function ComputeSolutionSpaceSize() As Numerics.BigInteger

        ' Falls back to mapping the complete design space when Setup has not yet cached one.
        Dim desMap As DesignSpace = _dSpace
        If desMap Is Nothing Then desMap = SOSConfigurationFormulator.MapCompleteDesignSpace(mySOS)

        Return desMap.ComputeSizeOfSearchSpace

    End Function

    Public Overrides Function GetDesignSpace() As DesignSpace

        Dim desMap As DesignSpace = _dSpace
        If desMap Is Nothing Then desMap = SOSConfigurationFormulator.MapCompleteDesignSpace(mySOS)

        Return desMap

    End Function

    Public Overrides Function CreateUpgradeConfig(extractor As IVariableExtractor,
                                                  Optional desMap As DesignSpace = Nothing) As SOSUpgradeConfiguration

        ' Without a supplied map, uses the cached or freshly mapped space from GetDesignSpace.
        If desMap Is Nothing Then desMap = GetDesignSpace()

        ' Unlike BuildUpgradeConfiguration, this passes the SOS's enumerated timeframe ranges.
        Return SOSConfigurationFormulator.GetUpgradeConfiguration(extractor, mySOS, desMap, mySOS.EnumerateTimeframeRanges())

    End Function

    ''' <summary>
    ''' Counts recorded steps: Setup records at 0 and moves it to 1, then each StepOne records at
    ''' the current value and increments.
    ''' </summary>
    Private _currStep As Integer = 0

    ''' <inheritdoc/>
    Public Overrides ReadOnly Property CurrentStep As Integer
        Get
            Return _currStep
        End Get
    End Property

    Public Overrides Property FitnessAssessor As FitnessAssessor
        Get
            Return _ftnsAssessor
        End Get
        Set(value As FitnessAssessor)

            Dim castVal As SOSFitnessAssessor = TryCast(value, SOSFitnessAssessor)
            ' Nothing is accepted and clears the assessor; any non-SOS assessor is rejected with
            ' an error.
            If value IsNot Nothing AndAlso castVal Is Nothing Then

                Throw New ApplicationError("A " & GetTypeAndIDString() & " requires a SOSFitnessAssessor.  One of type """ & value.GetType().Name & """ has been supplied.")

            End If

            ' The previous assessor is kept so it can be handed to the change notification after
            ' the swap.
            Dim emp As SOSFitnessAssessor = _ftnsAssessor
            _ftnsAssessor = castVal
            OnChangedFitnessAssessor(emp)

        End Set
    End Property
    'Have to do this explicit interface implementation because VB doesn't support covariance like C# does
    Private Property FitnessAssessor_Interface As SOSFitnessAssessor Implements ISOSSolver.FitnessAssessor
        Get
            Return _ftnsAssessor
        End Get
        Set(value As SOSFitnessAssessor)
            ' Goes through the public property so the type check and change notification apply.
            Me.FitnessAssessor = value
        End Set
    End Property

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        ' Maps every stored Guid to the SOS's resolved id, then applies this to constraints and to
        ' both kinds of suboption dependency.
        Dim resolver As New Converter(Of Guid, Guid)(Function(id As Guid) mySOS.ResolveID(id))
        ResolveResponseFunctionGroupReferences(Of SOSConstraint)(mySOS.Constraints, AddressOf resolver.Invoke)
        ResolveResponseFunctionGroupReferences(Of NecessitationSOSSuboptionDependency)(mySOS.NecessitationSuboptionDependencies, AddressOf resolver.Invoke)
        ResolveResponseFunctionGroupReferences(Of ObviationSOSSuboptionDependency)(mySOS.ObviationSuboptionDependencies, AddressOf resolver.Invoke)

    End Sub

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forVersion As Version, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        ' The evaluator, fitness assessor and recorded steps that SolverInterface.Serialize
        ' writes are read back, so a loaded run shows its iterations.
        errLog = MyBase.Deserialize(typeTag, from, forVersion, errLog)
        ' Each child node is optional; when it is present, only the first object deserialized from
        ' it is used.
        Dim evalerNode = from.FirstChildOfType(GetType(Evaluator))
        If evalerNode IsNot Nothing Then Me.Evaluator = evalerNode.Deserialize(Of Evaluator)(typeTag, errLog, mySOS).First
        Dim ftnsNode = from.FirstChildOfType(GetType(FitnessAssessor))
        If ftnsNode IsNot Nothing Then Me.FitnessAssessor = ftnsNode.Deserialize(Of FitnessAssessor)(typeTag, errLog, mySOS).First
        Dim solnsNode = from.FirstChildOfType(GetType(NewIterationDataSet), True)
        ' Replaces the empty result set made by the constructor, so loaded iterations become
        ' visible through AllData.
        If solnsNode IsNot Nothing Then _solutions = solnsNode.Deserialize(Of NewIterationDataSet)(typeTag, errLog, mySOS).First

        Return errLog

    End Function

    Public Overrides Property Evaluator As Evaluator
        Get
            Return SOSEvaluator
        End Get
        Set(value As Evaluator)

            Dim castVal As SOSEvaluator = TryCast(value, SOSEvaluator)
            ' As with the fitness assessor, Nothing clears the evaluator and a non-SOS evaluator
            ' is rejected.
            If value IsNot Nothing AndAlso castVal Is Nothing Then

                Throw New ApplicationError("A " & GetTypeAndIDString() & " requires a SOSEvaluator.  One of type """ &
                                           value.GetType.Name & """ has been supplied.")

            End If

            ' The old evaluator is captured before replacement and passed to OnChangedEvaluator.
            Dim emp As SOSEvaluator = SOSEvaluator
            SOSEvaluator = castVal
            OnChangedEvaluator(emp)

        End Set
    End Property

    Public Overrides Function Setup(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        ' The validated log is held only for the length of Setup and is cleared at the end.
        _runLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Caches one design space so GetDesignSpace and BuildUpgradeConfiguration both use the
        ' same mapping for the whole run.
        _dSpace = SOSConfigurationFormulator.MapCompleteDesignSpace(mySOS)
        ' Starts a new result set labelled with this solver's id and the setup time, discarding
        ' earlier results.
        _solutions = New NewIterationDataSet(mySOS, "Results of " & Me.StringID & " @ " & Date.Now.ToString)
        _currStep = 0
        Me.Reset()
        Me.Start()
        RaiseBeforeSetupEvent()

        Try

            _hasHardLims = mySOS.HasHardLimits
            ' A non-zero RandomSeed makes the shuffles and random start reproducible.
            If Me.RandomSeed <> 0 Then

                _rng = New Random(Me.RandomSeed)

            Else

                ' Masking the ticks with Integer.MaxValue clears the sign and high bits, so CInt
                ' cannot overflow and the seed is non-negative.
                _rng = New Random(CInt(Now.Ticks And Integer.MaxValue))

            End If

            ' Builds the choice-count table in the same order as the vector: components in loading
            ' order, single-choice variables first, then multi-choice variables. Position i here
            ' gives the number of choices for vector position i.
            _ncs = New Common.Collections.List(Of Integer)(_dSpace.TotalOptionVariables)
            For Each compID As IUniquelyIdentified In _dSpace.OrderOfLoading

                With _dSpace(compID)

                    Dim osmap As SingleOptionDesignSpaceMap = .SingleChoiceOptionDesignSpaceMap
                    For i As Integer = 0 To osmap.NumVariables - 1

                        _ncs.Add(osmap.TotalOptionChoiceIndices(i))

                    Next

                    Dim msmap As MultiOptionDesignSpaceMap = .MultiChoiceOptionDesignSpaceMap
                    For i As Integer = 0 To msmap.NumVariables - 1

                        _ncs.Add(msmap.TotalOptionChoiceIndices(i))

                    Next

                End With

            Next

            ' Evaluates and assesses the starting point, records it as step 0, and advances the
            ' counter to 1.
            Dim sltn As SOSUpgradeConfiguration = CreateInitialSolution()
            Me.Evaluator.ComputeAllResponses(sltn, _runLog)
            Me.FitnessAssessor.AssessFitness(sltn, ResponseFunctionGroups, _runLog)
            RecordSolution(sltn, _currStep)
            _currStep += 1

        Catch ex As Exception

            ' Any failure during setup is logged and the solver is canceled; the after-setup event
            ' is still raised.
            errLog.AddEntry(Common.Logging.LogCategories.Error, "An exception of type """ &
                            ex.GetType.FullName & """ was caught while setting up the enumerative solver problem.  The exception reads: " &
                            ExtractFullMessage(ex, True, False), Nothing)
            SetCanceled()

        End Try

        RaiseAfterSetupEvent()
        _runLog = Nothing

        Return errLog

    End Function

    Protected Overrides Function StepOne(ByVal errLog As Common.Logging.Log) As Boolean

        ' Works on a copy so _currVars stays the baseline for the changed check at the end of the
        ' sweep.
        Dim newVars As New Common.Collections.List(Of Double)(_currVars)
        Dim nDes As Integer = GetDesignSpace().TotalOptionVariables
        Dim order As New Common.Collections.List(Of Integer)(nDes)
        Dim sltn As SOSUpgradeConfiguration
        Dim fitness, bestFitness As Double
        Dim bestSltn As SOSUpgradeConfiguration
        Dim bestViolation As Double
        Dim changed As Boolean
        ' Fills the list with the indices 0 to nDes-1, which is then shuffled so each sweep visits
        ' the variables in a random order.
        For i As Integer = 0 To nDes - 1

            order.Add(i)

        Next
        Common.Collections.UtilFuncs.RandomShuffle(order, 1, _rng)

        ' Evaluates the unchanged vector first; its fitness and violation are the bar every
        ' candidate must beat.
        sltn = BuildUpgradeConfiguration(newVars)
        Me.Evaluator.ComputeAllResponses(sltn, errLog)
        Me.FitnessAssessor.AssessFitness(sltn, ResponseFunctionGroups, errLog)
        fitness = sltn("Overall Fitness")
        bestFitness = fitness
        bestSltn = sltn
        bestViolation = sltn.CumulativeViolation(True, True)

        ' Each variable is optimized with all others held fixed. Because the winning choice is
        ' written back before moving on, later variables are tried against earlier improvements.
        For i As Integer = 0 To nDes - 1

            Dim varIdx As Integer = order(i)
            Dim bestChoice As Integer = CInt(newVars(varIdx))
            Dim currChoice As Integer = bestChoice
            ' Tries every other choice; for example, with 3 choices and a current choice of 1,
            ' choices 0 and 2 are built and evaluated.
            For choice As Integer = 0 To _ncs(varIdx) - 1

                If choice = currChoice Then Continue For

                newVars(varIdx) = choice
                sltn = BuildUpgradeConfiguration(newVars)
                Me.Evaluator.ComputeAllResponses(sltn, errLog)
                Dim violation As Double = 0
                ' With hard limits, a candidate whose cumulative violation exceeds the best so far
                ' is skipped before the fitness assessment; equal violation is allowed through.
                If _hasHardLims Then

                    violation = sltn.CumulativeViolation(True, True)
                    If violation > bestViolation Then Continue For

                End If

                Me.FitnessAssessor.AssessFitness(sltn, ResponseFunctionGroups, errLog)
                fitness = sltn("Overall Fitness")
                ' A strict comparison means a tie keeps the earlier choice, so the vector changes
                ' only on real improvement.
                If fitness > bestFitness Then

                    bestFitness = fitness
                    bestChoice = choice
                    bestSltn = sltn
                    bestViolation = violation

                End If

            Next

            ' Writes back the best choice, or restores the original one when no candidate
            ' improved.
            newVars(varIdx) = bestChoice

        Next

        ' A False result means the sweep kept every choice.
        changed = Not Common.Collections.UtilFuncs.ItemListEquality(newVars, _currVars, Nothing)
        _currVars = newVars
        ' bestSltn is replaced only when a choice improves, so it always matches the final
        ' newVars.
        RecordSolution(bestSltn, _currStep)
        _currStep += 1

        Return changed

    End Function

    Public Overrides Function TakeDown(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        errLog = MyBase.TakeDown(errLog)
        ' The step count recorded so far is passed to both take-down events.
        Dim noIt As Integer = Me.CurrentStep
        RaiseBeforeTakeDownEvent(noIt)
        RaiseAfterTakeDownEvent(noIt)
        Finish()

        Return errLog

    End Function

    Public Overrides Function CheckAllResponseFunctionsInGroups(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        Return CheckAllResponseFunctionsInGroups(mySOS, errLog)

    End Function

    ''' <summary>
    ''' Delegates to the = operator, which compares the two solvers as SolverInterface instances.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean

        If obj Is Me Then Return True

        Dim cast As StackelbergEnumerativeSOSSolver = TryCast(obj, StackelbergEnumerativeSOSSolver)

        Return cast IsNot Nothing AndAlso Me = cast

    End Function

    ''' <summary>
    ''' Requires the other entity to be this same solver type before the base comparison with the id
    ''' map.
    ''' </summary>
    Public Overrides Function Equals(other As IEntity, idMap As Common.Entities.GUIDMapManager) As Boolean

        Dim cast As StackelbergEnumerativeSOSSolver = TryCast(other, StackelbergEnumerativeSOSSolver)

        Return cast IsNot Nothing AndAlso MyBase.Equals(other, idMap)

    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean

        If other Is Me Then Return True

        Dim cast As StackelbergEnumerativeSOSSolver = TryCast(other, StackelbergEnumerativeSOSSolver)

        Return cast IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)

    End Function

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Returns as soon as any component has an option variable, and logs an error only when none
    ''' has any.
    ''' </summary>
    Public Overridable Function CheckHasOptionVariables(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Dim des As DesignSpace = GetDesignSpace()

        For Each sysID As IUniquelyIdentified In des.OrderOfLoading

            Dim rules As DesignSpaceMap = des(sysID)

            If rules.NumOptionVariables > 0 Then Return errLog

        Next

        errLog.AddEntry(Common.Logging.LogCategories.Error,
                        FirstCharUpper(Me.GetTypeAndIDString()) & " cannot be used on a problem with no technology options.", Nothing)

        Return errLog

    End Function

    Public Overrides Function VerifyUsability(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        errLog = MyBase.VerifyUsability(errLog)
        CheckHasOptionVariables(errLog)

        Return errLog

    End Function

    ''' <summary>
    ''' Equality operator (taking Nothing/Null into account).
    ''' </summary>
    ''' <param name="o1">The first object to be compared for equality.</param>
    ''' <param name="o2">The second object to be compared for equality.</param>
    ''' <returns>A Boolean value indicating whether the specified objects
    '''   are equal.</returns>
    Public Overloads Shared Operator =(ByVal o1 As StackelbergEnumerativeSOSSolver, ByVal o2 As StackelbergEnumerativeSOSSolver) As Boolean
        If o1 Is o2 Then Return True
        ' After the reference check, equality is decided by the SolverInterface operator.
        Return DirectCast(o1, SolverInterface) = DirectCast(o2, SolverInterface)
    End Operator

    ''' <summary>
    ''' Inequality operator (taking Nothing/Null into account).
    ''' </summary>
    ''' <param name="o1">The first object to be compared for inequality.</param>
    ''' <param name="o2">The second object to be compared for inequality.</param>
    ''' <returns>A Boolean value indicating whether the specified objects
    '''   are not equal.</returns>
    Public Overloads Shared Operator <>(ByVal o1 As StackelbergEnumerativeSOSSolver, ByVal o2 As StackelbergEnumerativeSOSSolver) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "Protected methods"

    ''' <summary>
    ''' When warm_start_stackelberg.dat exists in the data directory, lines are read until one
    ''' parses; the result is Nothing if none parses. Otherwise each variable gets a random choice.
    ''' </summary>
    Protected Overridable Function CreateInitialSolution() As SOSUpgradeConfiguration

        Dim newHome As String = ResolveEnvironmentVariables(DataDirectory)
        Dim warmStartFNm As String = IO.Path.Combine(newHome, "warm_start_stackelberg.dat")

        If IO.File.Exists(warmStartFNm) Then

            Using reader As New IO.StreamReader(warmStartFNm)

                Dim testSol As SOSUpgradeConfiguration = Nothing
                Do Until testSol IsNot Nothing OrElse reader.EndOfStream
                    testSol = ParseSolution(reader.ReadLine())
                Loop
                Return testSol

            End Using

        Else

            Dim nDes As Integer = GetDesignSpace().TotalOptionVariables
            _currVars = New Common.Collections.List(Of Double)(nDes)
            For i As Integer = 0 To nDes - 1

                ' Random.Next excludes its upper bound; with 4 choices the value is drawn from 0
                ' to 3.
                _currVars.Add(_rng.Next(0, _ncs(i)))

            Next

            Return BuildUpgradeConfiguration(_currVars)

        End If

    End Function

    ''' <summary>
    ''' Finds the delimiter by growing a prefix while it still parses as a Double. At the first
    ''' character that ends the number, the delimiter runs from there up to the next digit or
    ''' LEGIT_CHARS character. The line is then split on it, and the first nDes parts must all be
    ''' integers.
    ''' </summary>
    Protected Overridable Function ParseSolution(ByVal solTxt As String) As SOSUpgradeConfiguration

        Dim nDes As Integer = GetDesignSpace().TotalOptionVariables
        solTxt = solTxt.Trim
        Dim test As Double = 0
        Dim delim As String = ""
        For i As Integer = 0 To solTxt.Length - 1

            Dim chr As Char = solTxt(i)
            If (Char.IsDigit(chr) OrElse LEGIT_CHARS.IndexOf(chr) <> -1) AndAlso
                    Double.TryParse(solTxt.Substring(0, i + 1), test) Then

                'keep looking

            Else

                For j As Integer = i + 1 To solTxt.Length - 1

                    chr = solTxt(j)
                    If Char.IsDigit(chr) OrElse LEGIT_CHARS.IndexOf(chr) <> -1 Then

                        ' If no digit or LEGIT_CHARS character follows, delim stays as it was and
                        ' the split uses that value.
                        delim = solTxt.Substring(i, j - i)
                        Exit For

                    End If

                Next

                Exit For

            End If

        Next
        Dim parts() As String = solTxt.Split(New String() {delim}, StringSplitOptions.None)
        ' Too few parts rejects the line; parts beyond the first nDes are ignored.
        If parts.Length < nDes Then

            Return Nothing

        Else

            _currVars = New Common.Collections.List(Of Double)(nDes)
            For i As Integer = 0 To nDes - 1

                Dim nxt As Integer = 0
                ' One non-integer part rejects the whole line.
                If Not Integer.TryParse(parts(i), nxt) Then

                    Return Nothing

                Else

                    _currVars.Add(nxt)

                End If

            Next

            Return BuildUpgradeConfiguration(_currVars)

        End If

    End Function

    Protected Sub RecordSolution(ByVal sol As SOSUpgradeConfiguration, iteration As Integer)

        ' Each recorded configuration gets its own iteration entry, tagged with the step number.
        Dim it As New NewIterationData(mySOS, iteration, 1)
        it.AddConfiguration(sol)
        _solutions.Add(it)

    End Sub

    Protected Overridable Function BuildUpgradeConfiguration(ByVal upgList As Common.Collections.IReadOnlyList(Of Double)) As SOSUpgradeConfiguration

        ' Uses the design space cached by Setup and no timeframe ranges.
        Return SOSConfigurationFormulator.GetUpgradeConfiguration(upgList, mySOS, _dSpace, Nothing)

    End Function

#End Region

#Region "Not public methods"

    ''' <summary>
    ''' The assessor field is set directly here, so no assessor change notification fires; the
    ''' evaluator goes through its property.
    ''' </summary>
    Public Sub New(ByVal forSOS As SystemOfSystems)
        MyBase.New("Stackelberg Enumerative SOS Solver", forSOS)
        _solutions = New NewIterationDataSet(mySOS)
        Me.Evaluator = New BasicSOSEvaluator(mySOS)
        _ftnsAssessor = New SummingFlatSOSFitnessAssessor(mySOS, DefaultNormalizer)
    End Sub

    ''' <summary>
    ''' Leaves the evaluator and fitness assessor unset; the caller must supply them before Setup.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal forSOS As SystemOfSystems)

        MyBase.New(name, forSOS)
        _solutions = New NewIterationDataSet(mySOS)

    End Sub

    ''' <summary>
    ''' Clones the evaluator, fitness assessor and recorded results for the target SOS.
    ''' </summary>
    Public Sub New(copy As StackelbergEnumerativeSOSSolver, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)

        MyBase.New(copy, forSOS, copyUID)
        If copy.Evaluator IsNot Nothing Then Me.Evaluator = DirectCast(copy.SOSEvaluator.Clone(mySOS, copyUID), SOSEvaluator)
        If copy.FitnessAssessor IsNot Nothing Then _ftnsAssessor = DirectCast(copy._ftnsAssessor.Clone(mySOS, copyUID), SOSFitnessAssessor)
        _solutions = DirectCast(copy._solutions.Clone(mySOS, copyUID), NewIterationDataSet)

    End Sub

    Public Sub New(copy As StackelbergEnumerativeSOSSolver, Optional copyUID As Boolean = False)
        Me.New(copy, copy.mySOS, copyUID)
    End Sub

#End Region

    Private _runLog As Common.Logging.Log

    ''' <summary>
    ''' Holds the current choice index of each option variable as a Double, in the same order as
    ''' _ncs.
    ''' </summary>
    Private _currVars As Common.Collections.IList(Of Double)

    ''' <summary>
    ''' Set in Setup from the SOS; when False, StepOne skips the per-candidate violation check.
    ''' </summary>
    Private _hasHardLims As Boolean

    Private _rng As Random

    ''' <summary>
    ''' Holds, for each vector position, the number of choices that variable allows.
    ''' </summary>
    Private _ncs As Common.Collections.List(Of Integer)

End Class
