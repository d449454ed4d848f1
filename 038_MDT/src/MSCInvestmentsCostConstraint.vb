' Runs and reads the investments (second) MSC optimization. It writes its input with the baseline
' flag cleared, passing in a base case cost, and stores its files with an "_Investments" suffix so
' they sit beside the baseline run's files. After a run it reads named tokens from the cached JSON
' result to list sized capacities, per-DER and per-wind investments, and a multi-line cost
' summary. Every reader goes through GetTokenValue, so a missing token or unread results show up
' as skipped list entries or "$0" text rather than exceptions.
Imports System.Text
Imports System.Text.Json
Imports Common
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Util
Imports DRANONO
Imports System.Runtime.CompilerServices

<TypeName("msc investments cost metric")> _
Public Class MSCInvestmentsCostConstraint
    Inherits MSCConstraint

#Region " LOG_SUPPORT "

    ''' <summary>
    ''' Holds this class's log entry prototypes keyed by ERRS values; the shared constructor fills
    ''' it once.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(MSCInvestmentsCostConstraint), False)
    Private Enum ERRS
        UNUSUAL_IMP_TYPE
    End Enum
    ''' <summary>
    ''' The two placeholders receive this metric's and its model's type-and-ID strings, in that
    ''' order, from CheckImprovementType.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.UNUSUAL_IMP_TYPE) = Logging.UtilFuncs.MakePrototype(LogCategories.WARNING, "{0} of {1} has an unusual improvement type for a cost metric.",
            "This metric has an expected improvement type.  Maximizing purchase cost is usually undesirable. If you indeed do want to use the unexpected improvement type, then this warning can be safely ignored.",
            {
                "The type and name of this metric.",
                "The type and name of the owner of this metric."
            })
        LOGENTMGR.AssertEntityType(GetType(MSCInvestmentsCostConstraint))
    End Sub

    Public Overrides Function CheckImprovementType(Optional errLog As Log = Nothing) As Log
        ' The base check runs first, so its entries precede this class's warning in the returned
        ' log.
        errLog = MyBase.CheckImprovementType(errLog)
        ' Only MAXIMIZE adds the warning; any other improvement type passes the log through
        ' unchanged.
        If (Me.ImprovementType = ImprovementType.MAXIMIZE) Then
            LOGENTMGR.AddEntryIf(ERRS.UNUSUAL_IMP_TYPE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString), FirstCharUpper(Me.myModel.GetTypeAndIDString))
        End If
        Return errLog
    End Function

    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of Common.Logging.LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' Base prototypes come first, then this class's.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub
    Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        Constraint.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub
#End Region

    Public Overrides ReadOnly Property PreferredFormat As String
        Get
            ' Currency with two decimals in the current culture, for example 250000 shows as
            ' "$250,000.00" under en-US.
            Return "C2"
        End Get
    End Property

    Public Overrides Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity
        ' A null target, or a model that is not an MSCModel, raises ApplicationError before any
        ' copy is made.
        If (forModel Is Nothing) Then Throw New ApplicationError("Attempt to clone " + Me.GetTypeAndIDString + " for a null model.")
        Dim mgcModel As MSCModel = TryCast(forModel, MSCModel)
        If (mgcModel Is Nothing) Then Throw New ApplicationError("Attempt to clone " + Me.GetTypeAndIDString + " without providing a Microgrid Sizing model.  Received " + MakeAorAnPhrase(CType(forModel, Entities.Entity).GetTypeAndIDString, False))
        Return New MSCInvestmentsCostConstraint(Me, mgcModel, copyUID)
    End Function
    ''' <summary>
    ''' MSCConstraint(forModel) does not set the evaluation mode or response settings, so they are
    ''' set here.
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
    Public Sub New(copy As MSCInvestmentsCostConstraint, Optional copyUID As Boolean = False)
        ' Goes through MSCConstraint, which copies into copy.Model and takes over Prefix.
        MyBase.New(copy, copyUID)
    End Sub
    ''' <summary>
    ''' Copy constructor which copies into the given model.
    ''' </summary>
    Public Sub New(copy As MSCInvestmentsCostConstraint, forModel As MSCModel, Optional copyUID As Boolean = True)
        MyBase.New(copy, forModel, copyUID)
    End Sub

    Public Function GetContinuousInvestments() As Common.Databinding.UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
        ' Initial capacity 8, kept in ascending order by the binding list.
        Dim result As New Common.Databinding.UIDObservableKeyedBindingList(Of MSCInvestmentOutput)(2 ^ 3, Common.Collections.SortType.ASCENDING)
        'Solar
        Dim value As Double = Me.GetTokenValue("Capacity[6]")
        If (value <> -1.0) Then
            ' These capacity entries pass False for both flags, unlike the DER entries (True,
            ' False) and the wind entries (False, True).
            result.Add(New MSCInvestmentOutput("Solar (kW)", value, False, False))
        End If
        'Energy Battery
        value = Me.GetTokenValue("Capacity[3]")
        If (value <> -1.0) Then
            result.Add(New MSCInvestmentOutput("Battery Energy (kWh)", value, False, False))
        End If
        'Power Battery
        value = Me.GetTokenValue("Capacity[4]")
        If (value <> -1.0) Then
            result.Add(New MSCInvestmentOutput("Battery Power (kW)", value, False, False))
        End If
        Return result
    End Function


    Public Function GetDERInvestments(derNames As Common.Collections.List(Of String)) As Common.Databinding.UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
        Dim result As New Common.Databinding.UIDObservableKeyedBindingList(Of MSCInvestmentOutput)(2 ^ 3, Common.Collections.SortType.ASCENDING)
        ' Token indices are 1-based while the names list is 0-based; for example names {"A","B"}
        ' read DERInvestment[1] as "A" and DERInvestment[2] as "B".
        For i = 1 To derNames.Count
            Dim derToken = "DERInvestment[" + i.ToString + "]"
            Dim value As Double = Me.GetTokenValue(derToken)
            ' Missing tokens are skipped, so the result can be shorter than derNames; an empty
            ' names list gives an empty result.
            If (value <> -1.0) Then
                result.Add(New MSCInvestmentOutput(derNames(i - 1), value, True, False))
            End If
        Next
        Return result
    End Function

    Public Function GetWindInvestments(windNames As Common.Collections.List(Of String)) As Common.Databinding.UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
        Dim result As New Common.Databinding.UIDObservableKeyedBindingList(Of MSCInvestmentOutput)(2 ^ 3, Common.Collections.SortType.ASCENDING)
        ' Uses the same 1-based token and 0-based name mapping as GetDERInvestments, for example
        ' WindInvestment[1] is labelled windNames(0).
        For i = 1 To windNames.Count
            Dim derToken = "WindInvestment[" + i.ToString + "]"
            Dim value As Double = Me.GetTokenValue(derToken)
            If (value <> -1.0) Then
                result.Add(New MSCInvestmentOutput(windNames(i - 1), value, False, True))
            End If
        Next
        Return result
    End Function

    Public Overloads Sub WriteMSCInputFile(msc As MicrogridSizingCapability, errLog As Log, Optional baseCaseCost As Double = 0)
        ' Writes the investments input with the baseline flag False and passes baseCaseCost into
        ' MSCInput.
        MyBase.WriteMSCInputFile(msc, False, errLog, baseCaseCost)
    End Sub

    Public Function GetCostsString(costFromFirstRun As Double) As String
        Dim sb As New StringBuilder(256)
        ' Every line starts with this text and keeps it when its token is unavailable.
        Dim defaultValueCost As String = "$0"
        Dim valueCostd As String = defaultValueCost
        Dim totalEnergyCostWithMicrogrid = Me.GetTokenValue("TotalEnergyCost")
        If (totalEnergyCostWithMicrogrid <> -1.0) Then
            valueCostd = totalEnergyCostWithMicrogrid.ToString("C2")
        End If
        sb.AppendLine("Total Annual Energy Cost with Microgrid: " + valueCostd)

        valueCostd = defaultValueCost
        Dim annualizedCapitalCostWithMicrogrid = Me.GetTokenValue("AnnualizedCapitalCost")
        If (annualizedCapitalCostWithMicrogrid <> -1.0) Then
            valueCostd = annualizedCapitalCostWithMicrogrid.ToString("C2")
        End If
        sb.AppendLine(vbTab + "Annualized Capital Costs of Microgrid: " + valueCostd)

        valueCostd = defaultValueCost
        ' Operating cost is derived only when both tokens exist; for example a total of 100000 and
        ' an annualized capital cost of 30000 give "$70,000.00".
        If (annualizedCapitalCostWithMicrogrid <> -1.0 AndAlso totalEnergyCostWithMicrogrid <> -1.0) Then
            valueCostd = (totalEnergyCostWithMicrogrid - annualizedCapitalCostWithMicrogrid).ToString("C2")
        End If
        ' This and the annualized capital line are tab-indented beneath the total energy cost
        ' line.
        sb.AppendLine(vbTab + "Annual Operating Costs with Microgrid: " + valueCostd)

        valueCostd = defaultValueCost
        Dim savings = Me.GetTokenValue("AnnualSavings")
        If (savings <> -1.0) Then
            valueCostd = savings.ToString("C2")
        End If
        sb.AppendLine("Annual Operating Savings: " + valueCostd)
        ' A blank line separates the annual figures from the upfront capital cost.
        sb.AppendLine()

        valueCostd = defaultValueCost
        Dim capitalCost = Me.GetTokenValue("UpfrontCapitalCost")
        If (capitalCost <> -1.0) Then
            valueCostd = capitalCost.ToString("C2")
        End If
        sb.AppendLine("Total Capital Costs of Microgrid: " + valueCostd)
        Return sb.ToString()
    End Function

    Public Overrides Function GetExecutionOutput() As String
        Dim sb As New StringBuilder(256)
        sb.AppendLine("pyomo output for second run of the MSC model:")
        ' StdStr holds the evaluator's console output from this metric's own run.
        sb.AppendLine(Me.PyomoEvaluator.StdStr)
        sb.AppendLine()
        Return sb.ToString
    End Function

    Protected Overrides Function GetOutputPath() As String
        ' For example, Prefix "case1" gives DataDirectory\case1_MSCResults_Investments.json, which
        ' Evaluate passes to Pyomo and PopulateResults reads.
        Return IO.Path.Combine(PyomoEvaluator.DataDirectory, Me.Prefix + "_MSCResults_Investments.json")
    End Function

    Protected Overrides Function GetDatPath() As String
        Return IO.Path.Combine(PyomoEvaluator.DataDirectory, Me.Prefix + "_MSCInput_Investments.dat")
    End Function

End Class
