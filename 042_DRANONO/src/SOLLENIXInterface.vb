' Abstract solver base that ties SolverInterface to the algorithm-config, problem-config and
' evaluation-functor contracts, leaving design evaluation, local search, response extraction and
' best-recording to subclasses. Instance fields hold the algorithm, configs, driver and run
' results; the stream and hijacker fields are shared by every instance.
Option Strict On
Option Explicit On
Option Infer Off
Option Compare Binary

Imports Common.Logging

Imports SOLLENIX.FrontEnd.Managed
Imports SOLLENIX.FrontEnd.VisualBasic

Imports System.IO

Partial Public MustInherit Class SOLLENIXInterface
    Inherits SolverInterface
    Implements VBJEGAAlgorithmConfigLoader
    Implements VBJEGAProblemConfigLoader
    Implements MEvaluationFunctor

#Region " Algorithm Defaults "

    ''' <summary>
    ''' Day, month, year, 24-hour time and hundredths of a second, joined by hyphens so the stamp
    ''' has no slashes or colons to break a file name.
    ''' </summary>
    Private Const LOG_FNAME_DATE_FMT As String = "dd-MM-yyyy-HH-mm-ss-ff"

#Region " Algorithm Attributes Mapping Defaults "

#End Region ' Algorithm Attributes Mapping Defaults

#Region " SOLLENIX Property Names "

#End Region ' SOLLENIX Property Names

#Region " Cerr Hijacking Declarations "

    ''' <summary>
    ''' Shared ReadOnly, so one writer serves all instances and can be set only in its declaration
    ''' or a shared constructor.
    ''' </summary>
    Private Shared ReadOnly CERRTXT As StreamWriter

    Private Shared ReadOnly COUTTXT As StreamWriter

    Private Shared ReadOnly CERRHIJ As MCerrHijacker

    Private Shared ReadOnly COUTHIJ As MCoutHijacker

#End Region ' Cerr Hijacking Declarations

#End Region ' Algorithm Defaults

#Region " Algorithm Attributes "

    Private _genAlg As MGeneticAlgorithm
    Private _algConfig As MAlgorithmConfig
    Private _probConfig As MProblemConfig
    Private _driver As MDriver

#Region " Algorithm Field Backers "

    Private _algName As String

    Private _evalConcurrency As UInt32

    Private _logFile As String

    Private _finalSolutions As SolutionVector
    Private _runLog As Log

#End Region ' Algorithm Field Backers

#End Region ' Algorithm Attributes

#Region " Driver Hijacking State "

#End Region ' Driver Hijacking State

#Region " ParetoFrontTransforms... "

    ''' <summary>
    ''' Implements MEvaluationFunctor.Evaluate directly, so each concrete subclass supplies the
    ''' evaluation callback.
    ''' </summary>
    Public MustOverride Function Evaluate(ByVal des As MDesign, ByVal injections As List(Of MDesign)) As Boolean Implements MEvaluationFunctor.Evaluate

    Protected MustOverride Sub PerformLocalSearch(ByVal fromSol As SOSUpgradeConfiguration, ByVal seedDes As MDesign, ByVal spaceMap As DesignSpaceMap, ByVal injections As List(Of MDesign), ByVal hardConCt As Integer)

    Protected MustOverride ReadOnly Property ResponseSetExtractor As IResponseSetExtractor

    Protected MustOverride Sub RecordBests()

#End Region ' ParetoFrontTransforms...

End Class
