' Runs and reads the baseline (first) MSC optimization and reports its total annual energy cost as
' currency text. It writes its input with the baseline flag set, then reads the "TotalEnergyCost"
' token from the JSON result that MSCConstraint loads and caches. Its .dat and .json files carry a
' "_Baseline" suffix, so they can share a Prefix and data directory with the investments run
' without overwriting its files. Setting the metric to maximize adds a warning to the log.
Imports System.IO
Imports System.Text
Imports System.Text.Json
Imports Common
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Util
Imports DRANONO
Imports System.Runtime.CompilerServices

<TypeName("msc baseline cost metric")> _
Public Class MSCBaselineCostConstraint
    Inherits MSCConstraint

#Region " LOG_SUPPORT "

    ''' <summary>
    ''' Holds this class's log entry prototypes keyed by ERRS values; the shared constructor fills
    ''' it once before any instance is used.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(MSCBaselineCostConstraint), False)
    Private Enum ERRS
        UNUSUAL_IMP_TYPE
    End Enum
    ''' <summary>
    ''' The prototype has two placeholders, which CheckImprovementType fills in order with this
    ''' metric's and its model's type-and-ID strings.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.UNUSUAL_IMP_TYPE) = Logging.UtilFuncs.MakePrototype(LogCategories.WARNING, "{0} of {1} has an unusual improvement type for a cost metric.",
            "This metric has an expected improvement type.  Maximizing purchase cost is usually undesirable. If you indeed do want to use the unexpected improvement type, then this warning can be safely ignored.",
            {
                "The type and name of this metric.",
                "The type and name of the owner of this metric."
            })
        LOGENTMGR.AssertEntityType(GetType(MSCBaselineCostConstraint))
    End Sub

    Public Overrides Function CheckImprovementType(Optional errLog As Log = Nothing) As Log
        ' The base check runs first, so its entries come before this class's warning in the
        ' returned log.
        errLog = MyBase.CheckImprovementType(errLog)
        ' MINIMIZE, and any type other than MAXIMIZE, leaves the log as the base check returned
        ' it.
        If (Me.ImprovementType = ImprovementType.MAXIMIZE) Then
            LOGENTMGR.AddEntryIf(ERRS.UNUSUAL_IMP_TYPE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString), FirstCharUpper(Me.myModel.GetTypeAndIDString))
        End If
        Return errLog
    End Function

    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of Common.Logging.LogEntryPrototype))
        ' Base prototypes are added before this class's, so the list holds both levels.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub
    Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        ' Inherited entries are registered first, then this class's own prototypes.
        Constraint.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub
#End Region
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of MSCBaselineCostConstraint)(Me, "Name")
        End Get
    End Property

    Public Overrides ReadOnly Property PreferredFormat As String
        Get
            ' Standard .NET currency format with two decimals and the current culture's symbol;
            ' for example 1234.5 shows as "$1,234.50" under en-US.
            Return "C2"
        End Get
    End Property

    Public Overrides Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity
        ' Cloning needs a target model that is not null and is an MSCModel; otherwise an
        ' ApplicationError is raised before anything is copied.
        If (forModel Is Nothing) Then Throw New ApplicationError("Attempt to clone " + Me.GetTypeAndIDString + " for a null model.")
        Dim mgcModel As MSCModel = TryCast(forModel, MSCModel)
        If (mgcModel Is Nothing) Then Throw New ApplicationError("Attempt to clone " + Me.GetTypeAndIDString + " without providing a Microgrid Sizing model.  Received " + MakeAorAnPhrase(CType(forModel, Entities.Entity).GetTypeAndIDString, False))
        ' copyUID is passed on explicitly, so Clone's default of False applies rather than the
        ' copy constructor's default of True.
        Return New MSCBaselineCostConstraint(Me, mgcModel, copyUID)
    End Function
    ''' <summary>
    ''' MSCConstraint(forModel) only passes the model to its base, so this constructor sets the
    ''' evaluation mode and response settings itself.
    ''' </summary>
    Public Sub New(forModel As MSCModel)
        MyBase.New(forModel)
        Me.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal
        ' This response function, when defined by the end user, will always be minimized
        Me.ImprovementType = ImprovementType.MINIMIZE
        Me.UseCumulativeResponses = False
        Me.UsePeriodResponses = False
        Me.UseSingleValueResponse = True
    End Sub
    Public Sub New(forModel As MSCModel, name As String, Optional units As String = "")
        MyBase.New(forModel, name, units)
        Me.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal
        ' This response function, when defined by the end user, will always be minimized
        Me.ImprovementType = ImprovementType.MINIMIZE
        Me.UseCumulativeResponses = False
        Me.UsePeriodResponses = False
        Me.UseSingleValueResponse = True
    End Sub

    ''' <summary>
    ''' Copy constructor which assumes that the copy belongs to the same model.
    ''' </summary>
    ''' <param name="copy"></param>
    Public Sub New(copy As MSCBaselineCostConstraint, Optional copyUID As Boolean = False)
        ' Chains through MSCConstraint, which copies into copy.Model and also copies Prefix.
        MyBase.New(copy, copyUID)
    End Sub
    ''' <summary>
    ''' Copy constructor which copies into the given model.
    ''' </summary>
    Public Sub New(copy As MSCBaselineCostConstraint, forModel As MSCModel, Optional copyUID As Boolean = True)
        MyBase.New(copy, forModel, copyUID)
    End Sub

    Public Overloads Sub WriteMSCInputFile(msc As MicrogridSizingCapability, errLog As Log)
        ' The baseline input is written with the baseline flag True and a base case cost of 0.
        MyBase.WriteMSCInputFile(msc, True, errLog)
    End Sub

    Public Function GetCostsString() As String
        ' Used when the token is missing or the results could not be read, because
        ' GetTotalEnergyCost then returns -1.0.
        Dim valueCostd As String = "Total Annual Energy Cost without Microgrid: $0"

        Dim totalEnergyCostWithOutMicrogrid = Me.GetTotalEnergyCost()
        If (totalEnergyCostWithOutMicrogrid <> -1.0) Then
            valueCostd = "Total Annual Energy Cost without Microgrid: " + totalEnergyCostWithOutMicrogrid.ToString("C2")
        End If
        Return valueCostd
    End Function

    Public Function GetTotalEnergyCost() As Double
        ' Returns -1.0 when the results file was not loaded, the token is absent, or its "Value"
        ' does not parse as a number.
        Return Me.GetTokenValue("TotalEnergyCost")
    End Function

    Public Overrides Function GetExecutionOutput() As String
        Dim sb As New StringBuilder(256)
        ' The first-run label matches this metric's place ahead of the investments run, which
        ' labels its output as the second run.
        sb.AppendLine("pyomo output for first run of the MSC model:")
        sb.AppendLine(Me.PyomoEvaluator.StdStr)
        sb.AppendLine()
        Return sb.ToString
    End Function

    Protected Overrides Function GetOutputPath() As String
        ' For example, Prefix "case1" gives DataDirectory\case1_MSCResults_Baseline.json; Evaluate
        ' and VerifyOutput both look for this path.
        Return IO.Path.Combine(PyomoEvaluator.DataDirectory, Me.Prefix + "_MSCResults_Baseline.json")
    End Function

    Protected Overrides Function GetDatPath() As String
        Return IO.Path.Combine(PyomoEvaluator.DataDirectory, Me.Prefix + "_MSCInput_Baseline.dat")
    End Function

End Class
