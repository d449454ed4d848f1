' Computes the total purchase cost of selected technology upgrades for one water network and
' reports it as a single value that is to be minimized. Each evaluation path walks pairs of option
' and suboption, checks that both are model-specific types, and sums
' ModelTechnologyOption.ComputePurchaseCost. One path reads solver roadmaps, one reads date-range
' selections, and one reads the upgrade configuration taken from a site configuration. A shared
' log-entry manager holds the warning raised when the metric is set to maximize.
Imports MDT.WaterControlAttribute
Imports Common
Imports Common.Collections
Imports Common.Logging
Imports Common.Exceptions
Imports Common.Units
Imports Units = Common.Units.Managed
Imports Common.Util
Imports DRANONO
Imports System.ComponentModel

<DisplayName("Purchase Cost")>
<TypeName("purchase cost metric")>
Public Class MDTWaterNetworkCostConstraint
    Inherits WaterNetworkCostConstraint

#Region "Properties"
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me)
        End Get
    End Property

    ''' <summary>
    ''' Dollar format with thousands separators and up to two decimals, e.g. 1234.567 shows as
    ''' $1,234.57 and 1234 as $1,234.
    ''' </summary>
    Public Overrides ReadOnly Property PreferredFormat As String
        Get
            Return "$#,##0.##"
        End Get
    End Property
#End Region

#Region "Checks"

    ''' <summary>
    ''' Runs the base checks first, then adds a warning if the improvement type is MAXIMIZE; the two
    ''' arguments fill the {0} and {1} placeholders of the prototype message.
    ''' </summary>
    Public Overrides Function CheckImprovementType(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.CheckImprovementType(errLog)
        If ImprovementType = ImprovementType.MAXIMIZE Then _
            LOGENTMGR.AddEntryIf(ERRS.UNUSUAL_IMP_TYPE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString), FirstCharUpper(Me.myModel.GetTypeAndIDString))
        Return errLog
    End Function

#End Region

#Region "Logging"

    Private Enum ERRS
        UNUSUAL_IMP_TYPE
    End Enum


    ''' <summary>
    ''' Shared by all instances; entries are keyed by the integer value of ERRS.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(MDTWaterNetworkCostConstraint), False)

    ''' <summary>
    ''' The prototype must be registered here before CheckImprovementType can log UNUSUAL_IMP_TYPE
    ''' or GetEntryPrototypes can report it.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.UNUSUAL_IMP_TYPE) =
            MakePrototype(8, "{0} of {1} has an unusual improvement type for a cost metric.",
                          "This metric has an expected improvement type.  Maximizing purchase cost is usually undesirable. If you indeed do want to use the unexpected improvement type, then this warning can be safely ignored.",
                          "The type and name of this metric.", "The type and name of the owner of this metric.")

        LOGENTMGR.AssertEntityType(GetType(MDTWaterNetworkCostConstraint))
    End Sub

    ''' <summary>
    ''' Adds the base prototypes first, then this class's own, so the list holds both.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(into As Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Registers the entries of Constraint, then those held by this class's manager.
    ''' </summary>
    Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        Constraint.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region

#Region "Evaluation"

    ''' <summary>
    ''' Returns a single summed cost. Without the IMPLEMENTATION flag, or with no roadmaps, the response
    ''' is 0.
    ''' </summary>
    Public Overrides Function Evaluate(Of TechOptT As TechnologyOption,
                                        SuboptT As TechnologySuboption)(roadmaps As IReadOnlyDictionary(Of TechOptT, IReadOnlyDateRangeMap(Of SuboptT)),
                                        Optional calcs As CALCULATION_COMPONENTS = CALCULATION_COMPONENTS.ALL) As Response

        ' Stays 0 when the IMPLEMENTATION bit is missing or roadmaps is empty, so the response is
        ' 0 rather than Nothing.
        Dim aggregatedPurchCost As Decimal = 0

        ' Requires the IMPLEMENTATION bit to be present in calcs, not just any one of them.
        If (calcs And CALCULATION_COMPONENTS.IMPLEMENTATION) = CALCULATION_COMPONENTS.IMPLEMENTATION Then
            'aggregate actions
            For Each kvp In roadmaps

                Dim tech As ModelTechnologyOption = TryCast(kvp.Key, ModelTechnologyOption)
                If tech Is Nothing Then _
                    Throw New ApplicationError("Technology option of other than MDT.ModelTechnologyOption was encountered by the MDT Solver.")
                ' Only the suboption of each roadmap's first entry is priced; later entries in the
                ' same roadmap add nothing. For example, two options costing 100 and 250 for their
                ' first suboptions give a response of 350.
                Dim sub0 As ModelTechnologySuboption = TryCast(kvp.Value.FirstOrDefault.Value, ModelTechnologySuboption)
                If sub0 Is Nothing Then _
                    Throw New ApplicationError("Null technology suboption was encountered by the MDT Solver for option " & tech.GetTypeAndIDString & ".")

                aggregatedPurchCost += tech.ComputePurchaseCost(sub0)

            Next 'option

        End If

        Return New Response(aggregatedPurchCost)

    End Function

    Public Overrides Function GetRelevantEffects(Of SuboptT As TechnologySuboption)(soSels As IReadOnlyDateRangeMap(Of SuboptT), so As SuboptT,
                                                                                             Optional calcs As CALCULATION_COMPONENTS = CALCULATION_COMPONENTS.ALL) As IReadOnlyDateRangeMap(Of Double)

        ' The AND keeps only the IMPLEMENTATION bit, so a calcs value made of other bits alone
        ' yields false.
        Dim requiresCalc = ((calcs And CALCULATION_COMPONENTS.IMPLEMENTATION) = CALCULATION_COMPONENTS.IMPLEMENTATION)

        Dim fullRange = Me.Site.DateRange
        ' The result always covers the site's full date range with one value, whatever dates
        ' soSels holds.
        Dim relevantEffects As New DateRangeMap(Of Double)(1, True)

        ' Without IMPLEMENTATION the full range still gets an entry, with value 0, rather than an empty
        ' map.
        If Not requiresCalc Then
            relevantEffects.AddLastNoConflict(fullRange, 0)
            Return relevantEffects
        End If

        Dim aggregatedPurchCost As Decimal = 0
        ' Each value of soSels is assigned to so in turn, and every value is priced, unlike
        ' Evaluate, which prices only the first entry of each roadmap.
        For Each so In soSels.Values

            Dim tech As ModelTechnologyOption = TryCast(so.Option, ModelTechnologyOption)
            If tech Is Nothing Then _
                    Throw New ApplicationError("Technology option of other than MDT.ModelTechnologyOption was encountered by the MDT Solver.")
            Dim sub0 As ModelTechnologySuboption = TryCast(so, ModelTechnologySuboption)
            If sub0 Is Nothing Then _
                    Throw New ApplicationError("Null technology suboption was encountered by the MDT Solver for option " & tech.GetTypeAndIDString & ".")

            aggregatedPurchCost += tech.ComputePurchaseCost(sub0)

        Next
        ' The summed cost applies to the whole site range, e.g. selections costing 40 and 60 give
        ' one entry of 100 over fullRange.
        relevantEffects.AddLastNoConflict(fullRange, aggregatedPurchCost)
        Return relevantEffects

    End Function

    Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response

        ' A missing configuration returns Nothing, not a zero response, so callers must handle
        ' Nothing.
        If config Is Nothing Then Return Nothing
        Dim upgr_config As ModelUpgradeConfiguration = config.ModelUpgradeConfig(myModel)
        If upgr_config Is Nothing Then
            Throw New ApplicationError("Unable to extract upgrade configuration for " & myModel.GetTypeAndIDString & " from site upgrade configuration.")
        End If

        ' aggregate actions across subnetworks and decisions
        Dim selected_option_map = upgr_config.GetUpgradeMaps
        Dim aggregatedPurchCost As Decimal = 0

        For Each kvp In selected_option_map

            Dim tech As ModelTechnologyOption = TryCast(kvp.Key, ModelTechnologyOption)
            If tech Is Nothing Then _
                Throw New ApplicationError("Technology option of other than MDT.ModelTechnologyOption was encountered by the MDT Solver.")
            ' No type cast is needed here, but a missing first entry still raises the
            ' null-suboption error.
            Dim sub0 As ModelTechnologySuboption = kvp.Value.FirstOrDefault.Value
            If sub0 Is Nothing Then _
                Throw New ApplicationError("Null technology suboption was encountered by the MDT Solver for option " & tech.GetTypeAndIDString & ".")

            aggregatedPurchCost += tech.ComputePurchaseCost(sub0)

        Next

        Dim resp = New Response(aggregatedPurchCost)
        ' When installResp is set, the response is stored on the upgrade configuration under this
        ' constraint, overwriting any earlier value.
        If installResp Then
            upgr_config.Response(Me) = resp
        End If
        Return resp

    End Function


#End Region

#Region "Construction"

    Public Sub New(forWN As WaterNetwork)
        Me.New(forWN, "Purchase Cost", Driver.Units.Dollar.PluralName)
    End Sub

    ''' <summary>
    ''' Both non-copy constructors fix the metric as an internal, minimized, single-value response,
    ''' with cumulative and per-period responses off.
    ''' </summary>
    Public Sub New(forWN As WaterNetwork, name As String, Optional units As String = "")
        MyBase.New(forWN, name, units)
        EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal
        ImprovementType = ImprovementType.MINIMIZE
        UseCumulativeResponses = False
        UsePeriodResponses = False
        UseSingleValueResponse = True
    End Sub

    Public Sub New(forProto As Prototype, forWN As WaterNetwork)
        MyBase.New(forProto, forWN)
        EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal
        ImprovementType = ImprovementType.MINIMIZE
        UseCumulativeResponses = False
        UsePeriodResponses = False
        UseSingleValueResponse = True
    End Sub

    ''' <summary>
    ''' Passes copyUID explicitly, so its default of False applies here, while the overload below
    ''' defaults to True when called directly.
    ''' </summary>
    Public Sub New(copy As MDTWaterNetworkCostConstraint, Optional copyUID As Boolean = False)
        Me.New(copy, copy.WaterNetwork, copyUID)
    End Sub

    ''' <summary>
    ''' Sets none of the evaluation flags itself; the copy has whatever MyBase.New(copy, ...)
    ''' carries over.
    ''' </summary>
    Public Sub New(copy As MDTWaterNetworkCostConstraint, forWN As WaterNetwork, Optional copyUID As Boolean = True)
        MyBase.New(copy, forWN, copyUID)
    End Sub

    ''' <summary>
    ''' Only a WaterNetwork model is accepted; a null model or another model type raises an
    ''' ApplicationError naming the received model.
    ''' </summary>
    Public Overrides Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity
        If forModel Is Nothing Then Throw New ApplicationError("Attempt to clone " & GetTypeAndIDString() & " for a null model.")
        Dim wn As WaterNetwork = TryCast(forModel, WaterNetwork)
        If wn Is Nothing Then Throw New ApplicationError("Attempt to clone " & GetTypeAndIDString() & " without providing a Water Network model.  Received " & MakeAorAnPhrase(forModel.GetTypeAndIDString))
        Return New MDTWaterNetworkCostConstraint(Me, wn, copyUID)
    End Function

    Public Overrides Function Clone(forWN As WaterNetwork, Optional copyUID As Boolean = False) As IWaterEntity
        Return New MDTWaterNetworkCostConstraint(Me, forWN, copyUID)
    End Function


#End Region

End Class
