' Prepares the shared and per-instance state of a solver interface that drives the SOLLENIX engine
' through VBJEGADriver. The shared constructor creates a per-version temp folder and opens
' timestamped cerr and cout text files, wrapping them in the hijacker objects. It then starts the
' engine's logging and fills the tables that map display names to engine method identifiers.
' Instance fields hold run settings whose string defaults are keys in those tables, and the copy
' constructors duplicate them field by field. Three structures adapt an MDesign, an MSolution or a
' delegate to IVariableExtractor so variable values can be read by integer index.
Option Strict On
Imports EngineeringDlls
Imports Utilities
Imports Common.Collections
Imports Common.IO
Imports Common.Events
Imports Common.Util
Imports Common.Exceptions
Imports SOLLENIX.FrontEnd.Managed
Imports SOLLENIX.FrontEnd.VisualBasic
Imports System.ComponentModel

Partial Public MustInherit Class SOLLENIXInterface
    Inherits SolverInterface
    Implements VBJEGAAlgorithmConfigLoader
    Implements VBJEGAProblemConfigLoader
    Implements MEvaluationFunctor

#Region " Fields "

    ''' <summary>
    ''' The folder name joins the application title and its full version string, so each installed
    ''' version writes its logs to its own folder under the user's temp directory.
    ''' </summary>
    Private Shared ReadOnly APP_DATA_PATH As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, My.Application.Info.Title & " " & My.Application.Info.Version.ToString())

    ''' <summary>
    ''' These tables are keyed by the display names used in the settings and hold the identifier
    ''' strings passed to the engine. Their capacities equal the number of entries the shared
    ''' constructor adds, so a new entry also needs the matching Add call there.
    ''' </summary>
    Protected Shared ReadOnly CROSS_METH_MAPPINGS As New Common.Collections.SortedList(Of String, String)(4)
    Protected Shared ReadOnly MUT_METH_MAPPINGS As New Common.Collections.SortedList(Of String, String)(4)
    Protected Shared ReadOnly CONV_METH_MAPPINGS As New Common.Collections.SortedList(Of String, String)(6)
    Protected Shared ReadOnly LOG_LEVEL_MAPPINGS As New Common.Collections.SortedList(Of String, Byte)(7)
    ''' <summary>
    ''' LOG_LEVELS lists the same seven names as LOG_LEVEL_MAPPINGS but in its own insertion order,
    ''' so adding or renaming a level means changing both collections.
    ''' </summary>
    Protected Shared ReadOnly LOG_LEVELS As New Common.Collections.List(Of String)(7)
    Protected Shared ReadOnly INIT_METH_MAPPINGS As New Common.Collections.SortedList(Of String, String)(2)
    Protected Shared ReadOnly LOG_BEHAVIORS As New Common.Collections.List(Of String)(2)

    ''' <summary>
    ''' Each property is looked up by its name as a string, with Type.EmptyTypes selecting the
    ''' non-indexed overload. Renaming a property without updating the string makes GetProperty
    ''' return Nothing for that field.
    ''' </summary>
    Private Shared ReadOnly ALG_NAME_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("AlgorithmName", Type.EmptyTypes)
    Private Shared ReadOnly CONV_NAME_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("ConvergerName", Type.EmptyTypes)
    Private Shared ReadOnly INIT_NAME_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("InitializerName", Type.EmptyTypes)
    Private Shared ReadOnly INIT_FILE_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("InitializationFile", Type.EmptyTypes)
    Private Shared ReadOnly MAX_EVAL_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("MaxEvaluations", Type.EmptyTypes)
    Private Shared ReadOnly MAX_GENS_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("MaxGenerations", Type.EmptyTypes)
    Private Shared ReadOnly MAX_TIME_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("MaxTime", Type.EmptyTypes)
    Private Shared ReadOnly TRACKED_GENS_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("NumTrackedGenerations", Type.EmptyTypes)
    Private Shared ReadOnly TRACKED_PCT_CHNG_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("TrackedPercentChange", Type.EmptyTypes)
    Private Shared ReadOnly CROSS_NAME_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("CrosserName", Type.EmptyTypes)
    Private Shared ReadOnly CROSS_RATE_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("CrossoverRate", Type.EmptyTypes)
    Private Shared ReadOnly NUM_CPTS_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("NumCrossoverPoints", Type.EmptyTypes)
    Private Shared ReadOnly MUT_NAME_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("MutatorName", Type.EmptyTypes)
    Private Shared ReadOnly MUT_RATE_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("MutationRate", Type.EmptyTypes)
    Private Shared ReadOnly EVAL_CONCUR_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("EvaluationConcurrency", Type.EmptyTypes)
    Private Shared ReadOnly POP_SIZE_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("PopulationSize", Type.EmptyTypes)
    Private Shared ReadOnly LOG_LEV_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("LoggingLevel", Type.EmptyTypes)
    Private Shared ReadOnly LOG_FNAME_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("LogFilename", Type.EmptyTypes)
    Private Shared ReadOnly LOG_BEHAV_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("LogBehavior", Type.EmptyTypes)
    Private Shared ReadOnly PRINT_EACH_POP_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("PrintEachPop", Type.EmptyTypes)
    Private Shared ReadOnly STORE_DISCARDS_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("StoreDiscards", Type.EmptyTypes)
    Private Shared ReadOnly MAX_STORED_DISCARDS_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("MaxStoredDiscards", Type.EmptyTypes)
    Private Shared ReadOnly RAND_SEED_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("RandomSeed", Type.EmptyTypes)
    Private Shared ReadOnly HIST_LEN_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("HistoryLength", Type.EmptyTypes)
    Private Shared ReadOnly USE_ENUM_INIT_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("UseEnumerativeInitialization", Type.EmptyTypes)
    Private Shared ReadOnly LOC_SRCH_IT_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("LocalSearchStartIteration", Type.EmptyTypes)
    Private Shared ReadOnly LOC_SRCH_PROB_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("LocalSearchProbability", Type.EmptyTypes)
    Private Shared ReadOnly ENUM_TIMEOUT_PROP As System.Reflection.PropertyInfo = GetType(SOLLENIXInterface).GetProperty("EnumerativeTimeout", Type.EmptyTypes)

    ''' <summary>
    ''' Every string default here must match a key added in the shared constructor. For example,
    ''' "Multi-Point Variable" maps to "multi_point_real" and "Replace Local" maps to
    ''' "local_uniform", so renaming a key without updating its default leaves a name with no
    ''' mapping.
    ''' </summary>
    Private _initializerName As String = "Random"
    Private _initFile As String = String.Empty
    Private _convergerName As String = "Max Evaluations or Generations"
    ''' <summary>
    ''' Limits start at the largest value their type can hold, so a limit the user never sets stays
    ''' at that maximum.
    ''' </summary>
    Private _maxEvals As UInteger = UInteger.MaxValue
    Private _maxGens As UInteger = UInteger.MaxValue
    Private _maxTime As Double = Double.MaxValue
    Private _numTrackedGens As UInteger = 10UI
    Private _trackedPctChnge As Double = 0.0
    Private _crosserName As String = "Multi-Point Variable"
    Private _crossoverRate As Double = 0.8
    Private _numCrossPts As UInteger = 2UI
    Private _mutatorName As String = "Replace Local"
    Private _mutationRate As Double = 0.1
    Private _popSize As UInteger = 100UI
    Private _logLevel As String = "Default"
    Private _logBehav As String = "Overwrite"
    Private _printEachPop As Boolean = False
    Private _storeDiscards As Boolean = False
    Private _maxStoredDiscards As UInteger = UInteger.MaxValue
    Private _useEnumInit As Boolean = False
    Private _finalStep As Integer = 0
    Private _randSeed As UInteger = 0UI
    Private _histLen As Integer = -1
    ''' <summary>
    ''' TimeSpan(0, 5, 0) is 0 hours, 5 minutes and 0 seconds.
    ''' </summary>
    Private _enumTimeout As New TimeSpan(0, 5, 0)
    ''' <summary>
    ''' The evaluator is built in the field initializer with the instance under construction. No
    ''' constructor in this file assigns it, so a copy gets its own evaluator bound to the copy
    ''' rather than sharing the source's.
    ''' </summary>
    Private ReadOnly _evaler As New MEvaluator(Me)
    Private _locSrchStartIt As Integer = 50
    Private _locSrchProb As Double = 0.15

#End Region 'Fields

#Region " Construction "

    ''' <summary>
    ''' This runs once, before the type is first used. All file and logging setup therefore happens
    ''' before any instance exists, and the mapping tables are full by the time instance code reads
    ''' them.
    ''' </summary>
    Shared Sub New()
        AddHandler System.Windows.Forms.Application.ApplicationExit, AddressOf application_Exit
        My.Computer.FileSystem.CreateDirectory(APP_DATA_PATH)
        ' One timestamp is reused for the cerr, cout and engine log names, so the files from a
        ' single run share the same suffix.
        Dim c As String = DateTime.Now.ToString(LOG_FNAME_DATE_FMT)
        CERRTXT = New System.IO.StreamWriter(APP_DATA_PATH & "/cerr_" & c & ".txt")
        COUTTXT = New System.IO.StreamWriter(APP_DATA_PATH & "/cout_" & c & ".txt")
        ' The hijackers take the writers created just above, so the writers must be opened first.
        CERRHIJ = New MCerrHijacker(CERRTXT)
        COUTHIJ = New MCoutHijacker(COUTTXT)
        ManageOldLogFiles(30)
        Dim d As String = "SOLLENIX-" & c & ".log"
        ' Any existing engine log with this run's name is removed first, so the engine starts
        ' writing into a new file. File.Delete does nothing when the file is absent.
        System.IO.File.Delete(System.IO.Path.Combine(APP_DATA_PATH, d))
        ' The engine is initialised only after the folder exists and the old log is gone, because
        ' it is given the full path inside APP_DATA_PATH.
        VBJEGADriver.InitializeSOLLENIX(System.IO.Path.Combine(APP_DATA_PATH, d), MAlgorithmConfig.Default, 0, MAlgorithmConfig.FatalBehavior.THROW, True)

        INIT_METH_MAPPINGS.Add("Random", "unique_random")
        INIT_METH_MAPPINGS.Add("Warm Start + Random", "flat_file")

        CROSS_METH_MAPPINGS.Add("Multi-Point Binary", "multi_point_binary")
        CROSS_METH_MAPPINGS.Add("Random Variable Shuffle", "shuffle_random")
        CROSS_METH_MAPPINGS.Add("Multi-Point Parameterized Binary", "multi_point_parameterized_binary")
        CROSS_METH_MAPPINGS.Add("Multi-Point Variable", "multi_point_real")

        MUT_METH_MAPPINGS.Add("Replace Uniform", "replace_uniform")
        MUT_METH_MAPPINGS.Add("Random Bit", "bit_random")
        MUT_METH_MAPPINGS.Add("Replace Local", "local_uniform")
        MUT_METH_MAPPINGS.Add("Offset Uniform", "offset_uniform")

        CONV_METH_MAPPINGS.Add("Max Evaluations or Generations", "max_evals_or_gens")
        CONV_METH_MAPPINGS.Add("Max Evaluations", "max_evaluations")
        CONV_METH_MAPPINGS.Add("Max Generations", "max_generations")
        CONV_METH_MAPPINGS.Add("Max Time", "max_time")

        LOG_LEVEL_MAPPINGS.Add("Debug", MAlgorithmConfig.Debug)
        LOG_LEVEL_MAPPINGS.Add("Verbose", MAlgorithmConfig.Verbose)
        LOG_LEVEL_MAPPINGS.Add("Normal", MAlgorithmConfig.Normal)
        LOG_LEVEL_MAPPINGS.Add("Quiet", MAlgorithmConfig.Quiet)
        LOG_LEVEL_MAPPINGS.Add("Fatal", MAlgorithmConfig.Fatal)
        LOG_LEVEL_MAPPINGS.Add("Silent", MAlgorithmConfig.Silent)
        LOG_LEVEL_MAPPINGS.Add("Default", MAlgorithmConfig.Default)

        ' Unlike the mapping table, this list places "Silent" before "Fatal", so code that relies
        ' on list order sees that sequence.
        LOG_LEVELS.Add("Debug")
        LOG_LEVELS.Add("Verbose")
        LOG_LEVELS.Add("Normal")
        LOG_LEVELS.Add("Quiet")
        LOG_LEVELS.Add("Silent")
        LOG_LEVELS.Add("Fatal")
        LOG_LEVELS.Add("Default")

        LOG_BEHAVIORS.Add("Overwrite")
        LOG_BEHAVIORS.Add("Append")
    End Sub

    ''' <summary>
    ''' Evaluation concurrency defaults to the processor count, and the log file comes from the
    ''' driver's global name. Every other setting keeps its field default.
    ''' </summary>
    Protected Sub New(ByVal name As String, ByVal forSOS As SystemOfSystems)
        MyBase.New(name, forSOS)
        Me._evalConcurrency = Common.Util.UtilFuncs.GetNumberOfProcessors()
        Me._logFile = MDriver.GetGlobalLogFilename()
    End Sub

    ''' <summary>
    ''' Every setting is copied one field at a time, so a new setting field must also be added here
    ''' or copies will silently fall back to its default. copyUID is passed through to the base
    ''' constructor.
    ''' </summary>
    Protected Sub New(ByVal copy As SOLLENIXInterface, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forSOS, copyUID)
        Me._algName = copy._algName
        Me._initFile = copy._initFile
        Me._initializerName = copy._initializerName
        Me._convergerName = copy._convergerName
        Me._maxEvals = copy._maxEvals
        Me._maxGens = copy._maxGens
        Me._maxTime = copy._maxTime
        Me._numTrackedGens = copy._numTrackedGens
        Me._trackedPctChnge = copy._trackedPctChnge
        Me._crosserName = copy._crosserName
        Me._crossoverRate = copy._crossoverRate
        Me._numCrossPts = copy._numCrossPts
        Me._mutatorName = copy._mutatorName
        Me._mutationRate = copy._mutationRate
        Me._evalConcurrency = copy._evalConcurrency
        Me._popSize = copy._popSize
        Me._logLevel = copy._logLevel
        Me._logFile = copy._logFile
        Me._logBehav = copy._logBehav
        Me._randSeed = copy._randSeed
        Me._printEachPop = copy._printEachPop
        Me._storeDiscards = copy._storeDiscards
        Me._maxStoredDiscards = copy._maxStoredDiscards
        Me._histLen = copy._histLen
        Me._useEnumInit = copy._useEnumInit
        Me._enumTimeout = copy._enumTimeout
        Me._locSrchProb = copy._locSrchProb
        Me._locSrchStartIt = copy._locSrchStartIt
    End Sub

    ''' <summary>
    ''' Forwards to the full copy constructor with the source's own system of systems, so the copy
    ''' belongs to the same SystemOfSystems.
    ''' </summary>
    Protected Sub New(ByVal copy As SOLLENIXInterface, Optional ByVal copyUID As Boolean = True)
        Me.New(copy, copy.mySOS, copyUID)
    End Sub

#End Region 'Construction

#Region " Extraction Helpers "

    ''' <summary>
    ''' Adapts an MDesign to IVariableExtractor. A default-valued instance holds Nothing, so it must
    ''' be built through New with a design before Value is read.
    ''' </summary>
    Protected Structure MDesignExtractionHelper
        Implements IVariableExtractor

        Private _mDes As MDesign

        Public ReadOnly Property Value(ByVal var As Integer) As Double Implements IVariableExtractor.Value
            Get
                ' CULng is a checked conversion, so a negative index throws OverflowException
                ' instead of wrapping to a huge unsigned index.
                Return Me._mDes.GetVariableRep(CULng(var))
            End Get
        End Property

        Public Sub New(ByVal mDes As MDesign)
            Me._mDes = mDes
        End Sub
    End Structure

    ''' <summary>
    ''' Same adapter as above but reading from an MSolution; the same non-Nothing and non-negative
    ''' index rules apply.
    ''' </summary>
    Protected Structure MSolutionExtractionHelper
        Implements IVariableExtractor

        Private _mDes As MSolution

        Public ReadOnly Property Value(ByVal var As Integer) As Double Implements IVariableExtractor.Value
            Get
                Return Me._mDes.GetVariableRep(CULng(var))
            End Get
        End Property

        Public Sub New(ByVal mDes As MSolution)
            Me._mDes = mDes
        End Sub
    End Structure

    ''' <summary>
    ''' Wraps any function from an unsigned index to a value. This lets callers supply variable
    ''' values without having an MDesign or MSolution.
    ''' </summary>
    Protected Structure DelegateExtractionHelper
        Implements IVariableExtractor

        Private _mDesExtract As Common.Util.UtilFuncs.UnaryFunction(Of Double, UInteger)

        Public ReadOnly Property Value(ByVal var As Integer) As Double Implements IVariableExtractor.Value
            Get
                ' CUInt is checked as well, so negative indexes fail here before the delegate is
                ' called.
                Return Me._mDesExtract.Invoke(CUInt(var))
            End Get
        End Property

        Public Sub New(ByVal mDesExtract As Common.Util.UtilFuncs.UnaryFunction(Of Double, UInteger))
            Me._mDesExtract = mDesExtract
        End Sub
    End Structure

#End Region 'Extraction Helpers

End Class
