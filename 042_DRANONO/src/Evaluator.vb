' Defines the abstract base for evaluators as a partial class: each subclass must compute
' responses for an upgrade configuration and expose its indirect and direct response functions,
' keyed by Guid. Shared reflection handles to eight properties are looked up by name once,
' alongside three maps that hold a pair of count accumulators per key, and three events that
' bracket a change to the parameter file pattern.
Imports System.Numerics
Imports Common
Imports Common.UI
Imports DRANONO.Excel
Imports DRANONO.UI.Controls.Evaluation
Imports DRANONO.UI.Forms


'''........................................................................................................
''' <summary>
''' A responder to a list of <see cref="ResponseFunction">response function</see>s. An evaluator may be
''' <b>indirect</b>, meaning the computation is facilitated by a set of parameter files and results files,
''' or <b>direct</b>, meaning the computation is performed within the bounds of this or some other program.
''' Each class that implements this abstract type is a specialized adapter, or gateway, to some
''' computational model of the system.
''' </summary>
<Common.Util.TypeNameAttribute("evaluator")>
Partial Public MustInherit Class Evaluator : Inherits Common.Entities.Entity

    '.........................................................................
    ' Interface for clients who call Evaluator to access information.

#Region "Public Functions"

    ''' <summary>
    ''' Callers may omit errLog, in which case overrides receive Nothing and must handle it; the
    ''' returned pair joins a log with a list of configurations.
    ''' </summary>
    Public MustOverride Function ComputeAllResponses(ByVal sosConfig As SOSUpgradeConfiguration,
                                                     Optional ByVal errLog As Common.Logging.Log = Nothing) _
    As Common.Util.Pair(Of Common.Logging.Log, Common.Collections.List(Of SOSUpgradeConfiguration))

    ''' <summary>
    ''' The indirect set is returned read-only, so callers can look functions up by Guid but cannot
    ''' add or remove them through this result.
    ''' </summary>
    Public MustOverride Function GetAllIndirectResponseFunctions() _
        As Common.Collections.IReadOnlyKeyedCollection(Of Guid, ResponseFunction)

    ''' <summary>
    ''' Mirrors the indirect accessor with the same Guid-keyed read-only shape, so both sets can be
    ''' handled by the same client code.
    ''' </summary>
    Public MustOverride Function GetAllDirectResponseFunctions() _
        As Common.Collections.IReadOnlyKeyedCollection(Of Guid, ResponseFunction)

#End Region

    '......................................................................................................
#Region "Canonical Properties"

    ''' <summary>
    ''' Each lookup runs once at type initialization; GetProperty returns Nothing if no public
    ''' parameterless property of that exact name exists, so renaming a property without updating
    ''' its string leaves the handle Nothing.
    ''' </summary>
    Private Shared ReadOnly FILE_DIR_PROP As System.Reflection.PropertyInfo =
        GetType(Evaluator).GetProperty("IndirectFileDirectory", Type.EmptyTypes)

    Private Shared ReadOnly WND_STYLE_PROP As System.Reflection.PropertyInfo =
        GetType(Evaluator).GetProperty("IndirectWindowStyle", Type.EmptyTypes)

    Private Shared ReadOnly PARAM_PAT_PROP As System.Reflection.PropertyInfo =
        GetType(Evaluator).GetProperty("IndirectParameterFilePattern", Type.EmptyTypes)

    Private Shared ReadOnly RESULT_PAT_PROP As System.Reflection.PropertyInfo =
        GetType(Evaluator).GetProperty("IndirectResultFilePattern", Type.EmptyTypes)

    Private Shared ReadOnly EVAL_DRIVER_PROP As System.Reflection.PropertyInfo =
        GetType(Evaluator).GetProperty("IndirectEvaluationDriver", Type.EmptyTypes)

    Private Shared ReadOnly PURGE_FILE_PROP As System.Reflection.PropertyInfo =
        GetType(Evaluator).GetProperty("PurgeIndirectFiles", Type.EmptyTypes)

    Private Shared ReadOnly IS_BAT_EVAL_PROP As System.Reflection.PropertyInfo =
        GetType(Evaluator).GetProperty("IsBatchEvaluator", Type.EmptyTypes)

    Private Shared ReadOnly TRACK_VIS_STATS_PROP As System.Reflection.PropertyInfo =
        GetType(Evaluator).GetProperty("TrackVisitationStatistics", Type.EmptyTypes)


#End Region

    '......................................................................................................
#Region "Attributes"

    ''' <summary>
    ''' Each map stores a pair of count accumulators per key; the same pair shape is used here for
    ''' suboptions, below for response functions, and for integer keys.
    ''' </summary>
    Private _subOptCtMap As Common.Collections.Dictionary(Of TechnologySuboption,
                                                            Common.Util.Pair(Of CountAccumulator, CountAccumulator))
    Private _respFuncCtMap As Common.Collections.Dictionary(Of ResponseFunction,
                                                            Common.Util.Pair(Of CountAccumulator, CountAccumulator))
    Private _subPairOptCtMap As Common.Collections.Dictionary(Of Integer, Common.Util.Pair(Of CountAccumulator, CountAccumulator))

#End Region

    '......................................................................................................
#Region "Events"


    ''' <summary>
    ''' Changing and AfterChanging both carry the pending value as modifying-value arguments, while
    ''' Changed carries undo-capable arguments, so the events are meant to fire in that order.
    ''' </summary>
    Public Event ChangingIndirectParameterFilePattern As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifyingValueEventArgs(Of String))

    Public Event AfterChangingIndirectParameterFilePattern As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifyingValueEventArgs(Of String))

    Public Event ChangedIndirectParameterFilePattern As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifiedValueWithUndoEventArgs(Of String))

#End Region

End Class
