Imports Common.Entities
Imports Common.Exceptions
Imports Common.Undoing

Public Class PerformanceMeasurePrototype(Of ImplT As PerformanceMeasure, FuncT)
    Inherits PerformanceMeasure

    ''' <summary>The type of the function measure that serves as the one that is going to be
    ''' evaluated (when .CreateImpl(Function f) is called).</summary>
    Public ReadOnly Property ImplType As Type

    Public Function CreateImpl(forFunc As FuncT) As ImplT
        ' Builds an ImplType instance with this prototype and forFunc as the creation arguments.
        ' The result is returned as ImplT, so ImplType should be ImplT or a type derived from it.
        Return Common.Reflection.UtilFuncs.CreateObjectInstance(Of ImplT)(ImplType, Me, forFunc)
    End Function

#Region "PerformanceMeasure Implementation"

    Public Overrides ReadOnly Property Baseline As Double
        Get
            ' Any read of Baseline throws, so code that holds a plain PerformanceMeasure must not
            ' read it from a prototype.
            Throw New NotSupportedException("Performance measure prototypes cannot calculate baselines.")
        End Get
    End Property

    Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
        Throw New NotSupportedException("Performance measure prototypes cannot evaluate themselves.")
    End Function

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Throw New NotSupportedException("Performance measure prototypes cannot be cloned.")
    End Function

    Public Overrides Function Clone(forFunc As [Function], Optional copyUID As Boolean = False) As FunctionMeasure
        Throw New NotSupportedException("Performance measure prototypes cannot be cloned.")
    End Function

    Protected Overrides Sub InstallDefaultCumulativeResponseData(undos As IUndoPack)
        ' A prototype has no default response data, so installing defaults just clears what is
        ' there and passes the undo pack along.
        ClearCumulativeResponseData(undos)
    End Sub

    Protected Overrides Sub InstallDefaultPeriodResponseData(undos As IUndoPack)
        ClearPeriodResponseData(undos)
    End Sub

    Protected Overrides Sub InstallDefaultSingleValueResponseData(undos As IUndoPack)
        ClearSingleValueResponseData(undos)
    End Sub

#End Region


#Region "Constructor"

    ''' <summary>
    ''' No func implCler function.
    ''' </summary>
    Public Sub New(prototypeImplType As Type, implName As String, Optional units As String = "", Optional impType As ImprovementType = DRANONO.ImprovementType.MAXIMIZE, Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
        MyBase.New(Nothing, Nothing, implName, units, impType, True, True, True, evalMode)
        ' The type is checked here, at construction, so CreateImpl is never asked to build a type
        ' that is not a performance measure.
        If Not Common.Reflection.UtilFuncs.IsA(prototypeImplType, GetType(PerformanceMeasure), False) Then _
            Throw New ApplicationError("The implType parameter to the PerformanceMeasurePrototype constructor must be of type PerformanceMeasure or derived.")
        _ImplType = prototypeImplType
    End Sub

#End Region

End Class
