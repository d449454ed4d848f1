' Gives the evaluator its visitation statistics, its evaluation entry points and its settings for
' direct and indirect evaluation. Each statistic map pairs two CountAccumulators, First for
' feasible and Second for infeasible visits, and is keyed by technology suboption, by suboption
' pair or by response function. Every statistics getter throws unless TrackVisitationStatistics is
' on, and ClearCaches empties these maps along with both helpers' caches. The settings are passed
' through to myDirectHelper or myIndirectHelper. Each public setter first builds an undo pack and
' then calls an indexed write-only overload, which runs the change through UndoManager so that it
' raises events and can be undone.
#Region "Option Statements"

Option Strict On
Option Explicit On
Option Infer On

#End Region

#Region "Imports Statements"


Imports Common
Imports Common.Collections
Imports Common.DataManagement.UndoManager
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util

#End Region

Partial Public MustInherit Class Evaluator
    Inherits Common.Entities.Entity

#Region "Events"

    Public Event OnEvaluationBegin As OnEvaluationBeginEventHandler
    Public Event OnEvaluationEnd As OnEvaluationEndEventHandler

#End Region

#Region "Fields"

    ''' <summary>
    ''' Holds the file directory, window style and parameter and result file patterns that the
    ''' Indirect* properties read and validate; WithEvents lets this class handle the helper's
    ''' events.
    ''' </summary>
    Protected WithEvents myIndirectHelper As IndirectEvaluationHelper

    ''' <summary>
    ''' direct evaluation helper.
    ''' </summary>
    Protected WithEvents myDirectHelper As DirectEvaluationHelper

#End Region

#Region "Methods"

#Region "From IEntityNode"

    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Of Evaluator)(Me, "Name")
        End Get
    End Property

#End Region

#Region "From IEntity"

    ''' <summary>
    ''' Adds the base entity's log entry prototypes to the shared list first, then the direct
    ''' helper's.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        myDirectHelper.GetEntryPrototypes(into)
    End Sub

#End Region

#Region "Logging"

    ''' <summary>
    ''' Shadows the shared base method of the same name and fills one registry, first with Entity's
    ''' entries and then with the direct helper's.
    ''' </summary>
    Public Shadows Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Int32, String))
        Entity.RegisterAllLogEntries(Of String)(reg)
        DirectEvaluationHelper.RegisterAllLogEntries(reg)
    End Sub

#End Region

#Region "Tracking visitation statistics"

    Public ReadOnly Property EvaluationNumber As Integer
        Get
            Return _evalNum
        End Get
    End Property

    Public ReadOnly Property EvaluationsInProgress As Integer
        Get
            Return _evalsInProgress
        End Get
    End Property

    Public ReadOnly Property EvaluationsComplete As Integer
        Get
            Return _evalsComplete
        End Get
    End Property

    Public Property TrackVisitationStatistics As Boolean
        Get
            Return _trackVisStats
        End Get
        Set(ByVal value As Boolean)
            ' The description records the old and new flag values, such as "from False to True",
            ' before the indexed setter does the actual change.
            Dim undos As New UndoPack(String.Concat("Change of visitation statistic tracking for ", GetTypeAndIDString(), " from ", CStr(_trackVisStats), " to ", CStr(value)))
            TrackVisitationStatistics(undos) = value
        End Set
    End Property

    Public WriteOnly Property TrackVisitationStatistics(ByVal undos As IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            ' Passes the current flag, the four change events and RaisePropertyChanged to the undo
            ' manager; unlike the indirect settings, no reset delegate is supplied here.
            UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(TrackVisitationStatistics), _trackVisStats, value, ChangingTrackVisitationStatisticsEvent, AfterChangingTrackVisitationStatisticsEvent, ChangedTrackVisitationStatisticsEvent, ChangeTrackVisitationStatisticsCanceledEvent, AddressOf RaisePropertyChanged, TRACK_VIS_STATS_PROP, "Track visitation statistics change", String.Empty, undos, Nothing, True)
        End Set
    End Property

    Public Overridable Function CheckTrackVisitationStatistics(Optional errLog As Log = Nothing) As Log
        ' Validates the stored flag by calling the overridable Test method, so an override there
        ' also changes this check.
        Return TestTrackVisitationStatistics(_trackVisStats, errLog)
    End Function

    Public Overridable Function TestTrackVisitationStatistics(potential As Boolean, Optional errLog As Log = Nothing) As Log
        ' Every Boolean is accepted here; the only work is making sure a log is returned through
        ' ValidateLog.
        Return ValidateLog(errLog)
    End Function

    Public ReadOnly Property OptionVisitationStatistics As IDictionary(Of TechnologySuboption, Pair(Of CountAccumulator, CountAccumulator))
        Get
            ' Reading the statistics while tracking is off throws ApplicationError instead of
            ' returning an empty or stale map.
            If Not TrackVisitationStatistics Then
                Throw New ApplicationError("An attempt was made to access the technology suboption visitation statistics despite the fact that this evaluator is not set to track them.")
            Else
                ' Returns the field's own dictionary rather than a copy, so a caller holding it
                ' sees later updates and the clearing done by ClearCaches.
                Return _subOptCtMap
            End If
        End Get
    End Property

    Public ReadOnly Property OptionPairingVisitationStatistics As IDictionary(Of Integer, Pair(Of CountAccumulator, CountAccumulator))
        Get
            If Not TrackVisitationStatistics Then
                Throw New ApplicationError("An attempt was made to access the technology suboption pairing visitation statistics despite the fact that this evaluator is not set to track them.")
            Else
                ' Keys in this map are values from PairwiseHashCode, not the suboption objects
                ' themselves.
                Return _subPairOptCtMap
            End If
        End Get
    End Property

    Public ReadOnly Property OptionPairingVisitationStatistics(subOpt1 As TechnologySuboption, subOpt2 As TechnologySuboption) As Pair(Of CountAccumulator, CountAccumulator)
        Get
            If Not TrackVisitationStatistics Then
                Throw New ApplicationError("An attempt was made to access the technology suboption pairing visitation statistics despite the fact that this evaluator is not set to track them.")
            Else
                Dim result As New Pair(Of CountAccumulator, CountAccumulator)
                ' PairwiseHashCode is symmetric, so (a, b) and (b, a) find the same entry.
                Dim hash As Int32 = PairwiseHashCode(subOpt1, subOpt2)
                _subPairOptCtMap.TryGetValue(hash, result)
                Return result
            End If
        End Get
    End Property

    Public ReadOnly Property ResponseFunctionVisitationStatistics As IDictionary(Of ResponseFunction, Pair(Of CountAccumulator, CountAccumulator))
        Get
            If Not TrackVisitationStatistics Then
                Throw New ApplicationError("An attempt was made to access the response function visitation statistics despite the fact that this evaluator is not set to track them.")
            Else
                Return _respFuncCtMap
            End If
        End Get
    End Property

    Public ReadOnly Property VisitationCounts(ByVal forRespFunc As ResponseFunction) As Pair(Of CountAccumulator, CountAccumulator)
        Get
            ' Indexes the response-function map, so it also throws when tracking is off; a
            ' response function with no entry raises KeyNotFoundException, as the IDictionary
            ' indexer specifies.
            Return ResponseFunctionVisitationStatistics(forRespFunc)
        End Get
    End Property

    Public ReadOnly Property FeasibleVisitationCount(ByVal forRespFunc As ResponseFunction) As Integer
        Get
            ' First holds the feasible count and Second the infeasible count; the methods below
            ' follow the same rule for suboptions.
            Return ResponseFunctionVisitationStatistics(forRespFunc).First.Count
        End Get
    End Property

    Public ReadOnly Property InfeasibleVisitationCount(ByVal forRespFunc As ResponseFunction) As Integer
        Get
            Return ResponseFunctionVisitationStatistics(forRespFunc).Second.Count
        End Get
    End Property

    Public ReadOnly Property VisitationCounts(ByVal forSubOpt As TechnologySuboption) As Pair(Of CountAccumulator, CountAccumulator)
        Get
            Return OptionVisitationStatistics(forSubOpt)
        End Get
    End Property

    Public Shared ReadOnly Property PairwiseHashCode(so1 As TechnologySuboption, so2 As TechnologySuboption) As Int32
        Get
            ' Calls GetHashCode on both arguments, so a Nothing suboption raises
            ' NullReferenceException.
            Dim hash1 As Int32 = so1.GetHashCode
            Dim hash2 As Int32 = so2.GetHashCode
            ' Putting the smaller hash first makes the result independent of argument order: with
            ' hashes 7 and 3, both calls reduce to HashCombine(3, 7).
            Dim min As Int32 = Math.Min(hash1, hash2)
            Dim max As Int32 = Math.Max(hash1, hash2)
            Return HashCombine(min, max)
        End Get
    End Property

    Public ReadOnly Property FeasibleVisitationCount(ByVal forSubOpt As TechnologySuboption) As Integer
        Get
            Return OptionVisitationStatistics(forSubOpt).First.Count
        End Get
    End Property

    Public ReadOnly Property InfeasibleVisitationCount(ByVal forSubOpt As TechnologySuboption) As Integer
        Get
            Return OptionVisitationStatistics(forSubOpt).Second.Count
        End Get
    End Property

#End Region

#Region "Evaluation procedures"

    Public Overridable Sub ClearCaches()
        ' Clears both helpers' caches before the statistic maps.
        myDirectHelper.ClearCaches()
        myIndirectHelper.ClearCaches()
        ' A map that was never created is skipped rather than dereferenced; the evaluation
        ' counters are left unchanged here.
        If _subOptCtMap IsNot Nothing Then _subOptCtMap.Clear()
        If _subPairOptCtMap IsNot Nothing Then _subPairOptCtMap.Clear()
        If _respFuncCtMap IsNot Nothing Then _respFuncCtMap.Clear()
    End Sub

    Public Overridable Function ComputeAllResponses(ByVal configs As IReadOnlyList(Of SOSUpgradeConfiguration), Optional ByVal errLog As Log = Nothing) As Pair(Of Log, List(Of SOSUpgradeConfiguration))
        ' Makes sure a log is present before the per-configuration results are merged into it.
        ValidateLog(errLog)
        Dim result As New List(Of SOSUpgradeConfiguration)(5)
        ' Runs the single-configuration overload for each input configuration, merges its log and
        ' collects every configuration it returns; empty input gives an empty list.
        For Each aConfig As SOSUpgradeConfiguration In configs
            Dim comp As Pair(Of Log, List(Of SOSUpgradeConfiguration)) = ComputeAllResponses(aConfig, errLog)
            errLog.Merge(comp.First)
            ' A Nothing list from one configuration adds nothing and does not stop the rest of the
            ' loop.
            If comp.Second IsNot Nothing Then result.AddRange(comp.Second)
        Next
        Return Common.Util.UtilFuncs.MakePair(errLog, result)
    End Function

    Public ReadOnly Property DirectEvaluatorParameters(ByVal ofEvalType As Type) As IReadOnlyDictionary(Of String, String)
        Get
            ' Returns the direct helper's read-only parameter set for the given evaluator type.
            Return myDirectHelper(ofEvalType)
        End Get
    End Property

    ''' <summary>
    ''' This method and the two below it change direct-evaluator parameters through the helper
    ''' without going through UndoManager, so these edits create no undo entries.
    ''' </summary>
    Public Sub AddDirectEvaluatorParameter(ByVal forEvalType As Type, ByVal key As String, ByVal value As String)
        myDirectHelper.AddParameter(forEvalType, key, value)
    End Sub

    Public Function RemoveDirectEvaluatorParameter(ByVal forEvalType As Type, ByVal key As String) As Boolean
        Return myDirectHelper.RemoveParameter(forEvalType, key)
    End Function

    Public Sub ClearDirectEvaluatorParameters(ByVal forEvalType As Type)
        myDirectHelper.ClearParameters(forEvalType)
    End Sub

    Public Property IndirectFileDirectory As String
        Get
            Return myIndirectHelper.FileDirectory
        End Get
        Set(value As String)
            Dim existing As String
            ' Nothing is rejected before any comparison, so the undo description and the helper
            ' never get a null directory.
            If value Is Nothing Then Throw New ArgumentNullException
            existing = IndirectFileDirectory
            ' Setting the current value again returns early, so no undo entry is recorded and no
            ' change events are raised.
            If value = existing Then Exit Property
            IndirectFileDirectory(BuildChangeUndoPack("indirect file directory", Me, existing, value)) = value
        End Set
    End Property

    Public WriteOnly Property IndirectFileDirectory(ByVal undos As IUndoPack) As String
        Set(ByVal fDir As String)
            ' Passes the helper's current directory and the ResetIndirectFileDirectory delegate
            ' along with the change events to the undo manager.
            UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(IndirectFileDirectory), IndirectHelper.FileDirectory, fDir, AddressOf ResetIndirectFileDirectory, ChangingIndirectFileDirectoryEvent, AfterChangingIndirectFileDirectoryEvent, ChangedIndirectFileDirectoryEvent, ChangeIndirectFileDirectoryCanceledEvent, AddressOf RaisePropertyChanged, FILE_DIR_PROP, "Indirect File Directory change", String.Empty, undos, Nothing, True)
        End Set
    End Property

    Public Overridable Function CheckIndirectFileDirectory(Optional errLog As Log = Nothing) As Log
        ' Validates the stored directory through the overridable Test method.
        Return TestIndirectFileDirectory(IndirectFileDirectory, errLog)
    End Function

    Public Overridable Function TestIndirectFileDirectory(potential As String, Optional errLog As Log = Nothing) As Log
        ' Validation rules for the directory belong to the indirect helper.
        Return myIndirectHelper.TestFileDirectory(potential, errLog)
    End Function

    Public Property IndirectWindowStyle As ProcessWindowStyle
        Get
            Return myIndirectHelper.WindowStyle
        End Get
        Set(value As ProcessWindowStyle)
            ' ProcessWindowStyle is an enum value type, so this setter has no null check, unlike
            ' the string settings.
            Dim existing As ProcessWindowStyle
            existing = IndirectWindowStyle
            If value = existing Then Exit Property
            IndirectWindowStyle(BuildChangeUndoPack("indirect window style", Me, existing, value)) = value
        End Set
    End Property

    Public WriteOnly Property IndirectWindowStyle(ByVal undos As IUndoPack) As ProcessWindowStyle
        Set(ByVal wndStyle As ProcessWindowStyle)
            ' Follows the same undoable path as the file directory, using the reset delegate and
            ' event set for the window style.
            UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(IndirectWindowStyle), IndirectHelper.WindowStyle, wndStyle, AddressOf ResetIndirectWindowStyle, ChangingIndirectWindowStyleEvent, AfterChangingIndirectWindowStyleEvent, ChangedIndirectWindowStyleEvent, ChangeIndirectWindowStyleCanceledEvent, AddressOf RaisePropertyChanged, WND_STYLE_PROP, "Indirect Window Style change", String.Empty, undos, Nothing, True)
        End Set
    End Property

    Public Overridable Function CheckIndirectWindowStyle(Optional errLog As Log = Nothing) As Log
        Return TestIndirectWindowStyle(IndirectWindowStyle, errLog)
    End Function

    Public Overridable Function TestIndirectWindowStyle(potential As ProcessWindowStyle, Optional errLog As Log = Nothing) As Log
        ' Window-style validation belongs to the indirect helper.
        Return myIndirectHelper.TestWindowStyle(potential, errLog)
    End Function

    Public Property IndirectParameterFilePattern As String
        Get
            Return myIndirectHelper.ParameterFilePattern
        End Get
        Set(value As String)
            Dim existing As String
            ' Nothing is rejected, and an unchanged pattern exits early, so a no-op assignment
            ' leaves no undo entry.
            If value Is Nothing Then Throw New ArgumentNullException
            existing = IndirectParameterFilePattern
            If value = existing Then Exit Property
            IndirectParameterFilePattern(BuildChangeUndoPack("indirect parameter file pattern", Me, existing, value)) = value
        End Set
    End Property

    Public WriteOnly Property IndirectParameterFilePattern(ByVal undos As IUndoPack) As String
        Set(ByVal fPat As String)
            ' The undo manager gets the helper's current pattern, the reset delegate and the
            ' parameter-pattern change events.
            UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(IndirectParameterFilePattern), IndirectHelper.ParameterFilePattern, fPat, AddressOf ResetIndirectParameterFilePattern, ChangingIndirectParameterFilePatternEvent, AfterChangingIndirectParameterFilePatternEvent, ChangedIndirectParameterFilePatternEvent, ChangeIndirectParameterFilePatternCanceledEvent, AddressOf RaisePropertyChanged, PARAM_PAT_PROP, "Indirect Parameter File Pattern change", String.Empty, undos, Nothing, True)
        End Set
    End Property

    Public Overridable Function CheckIndirectParameterFilePattern(Optional errLog As Log = Nothing) As Log
        Return TestIndirectParameterFilePattern(IndirectParameterFilePattern, errLog)
    End Function

    Public Overridable Function TestIndirectParameterFilePattern(potential As String, Optional errLog As Log = Nothing) As Log
        ' Pattern validation belongs to the indirect helper.
        Return myIndirectHelper.TestParameterFilePattern(potential, errLog)
    End Function

    Public Property IndirectResultFilePattern As String
        Get
            Return myIndirectHelper.ResultFilePattern
        End Get
        Set(value As String)
            Dim existing As String
            ' Nothing is rejected and an equal value exits early, as in the other string settings;
            ' otherwise the change goes through an undo pack to the indexed setter.
            If value Is Nothing Then Throw New ArgumentNullException
            existing = IndirectResultFilePattern
            If value = existing Then Exit Property
            IndirectResultFilePattern(BuildChangeUndoPack("indirect result file pattern", Me, existing, value)) = value
        End Set
    End Property

#End Region

#End Region

End Class
