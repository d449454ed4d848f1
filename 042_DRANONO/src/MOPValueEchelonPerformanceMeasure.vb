' Performance measure for an echelon function's MOP value; its name is fixed to NAME and its
' baseline is always 0. Its event handlers keep single value and cumulative responses from both
' being on under internal evaluation. Turning one on while the other is active is cancelled, and
' switching to internal mode with both active turns the single value off with undo support.
' Evaluate builds a response sized to the system's time intervals and, when asked, stores it in
' the configuration under the owning echelon. Renames are cancelled, and a mismatched name read
' from an archive is reset to NAME with a warning.
Imports Common.Collections
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports Common.Entities
Imports Common.Identified
Imports Common.Undoing

''' <summary>
''' PerformanceMeasure with a response based on the mission function's MOP value.  May be OODA dependent.
''' </summary>
''' <remarks></remarks>
<TypeNameAttribute("MOP value echelon performance measure")> _
Public Class MOPValueEchelonPerformanceMeasure
    Inherits EchelonPerformanceMeasure

    ''' <summary>
    ''' Required name for every instance; the handlers cancel renames and Deserialize resets any
    ''' other loaded name to this value.
    ''' </summary>
    Public Const NAME As String = "MOP Value"

#Region "Properties"

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me)
        End Get
    End Property

    ''' <summary>
    ''' Fixed at 0 for this measure type.
    ''' </summary>
    Public Overrides ReadOnly Property Baseline As Double
        Get
            Return 0
        End Get
    End Property

#End Region

#Region "Verify"

    ''' <summary>
    ''' Checks whether this function and its contained functions are ready for system of systems evaluation.  Checks need to proceed down the structural hierarchy.
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function CheckHasResponses(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' The combination is only reported here, not blocked; the change handlers below are what
        ' prevent it during editing.
        If EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal AndAlso UseCumulativeResponses AndAlso UseSingleValueResponse Then errLog.AddEntry(LogCategories.Warning, FirstCharUpper(GetTypeAndIDString) & " is set to use both single value and cumulative limits.  Since the single value of this performance measure type is the final accumulated value, the result will be ""double counting"" that final value and is generally a bad idea.")

        ' Base checks run after the warning and append to the same log.
        Return MyBase.CheckHasResponses(errLog)
    End Function

#End Region

#Region "Evaluation"

    Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
        ' Both maps are sized from the system of systems' interval count, so the response matches
        ' that timeline.
        Dim cumulativeMap As DateRangeMap(Of Double) = New DateRangeMap(Of Double)(mySOS.NumTimeIntervals, True)
        Dim periodSpecificMap As DateRangeMap(Of Double) = New DateRangeMap(Of Double)(mySOS.NumTimeIntervals, True)
        Dim activeDateRangesOODASequence As IReadOnlySortedIndexSet(Of DateRange) = mySOS.EnumerateTimeframeRanges
        Dim singleValue As Double = 0 'NOTE: the mission function, ignoring the period dependent MOP, doesn't know how to update the single value MOP correctly

        Dim result As Response = New Response(periodSpecificMap, cumulativeMap, singleValue)

        ' Stored under the owning echelon's entry for this measure only when installResp is True
        ' and a configuration is given. For example, Evaluate() with its defaults returns the
        ' response without touching any configuration.
        If installResp AndAlso config IsNot Nothing Then config.EchelonResponse(myEchelon).Response(Me) = result

        Return result
    End Function

#End Region

#Region "Clone"

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' Keeps the same owning function and echelon; copyUID False gives the clone a new identity
        ' by default.
        Return New MOPValueEchelonPerformanceMeasure(Me, copyUID)
    End Function

    Public Overrides Function Clone(forModFunc As EchelonFunction, Optional copyUID As Boolean = False) As EchelonPerformanceMeasure
        ' Binds the copy to forModFunc, whose echelon and system of systems become the copy's.
        Return New MOPValueEchelonPerformanceMeasure(Me, forModFunc, copyUID)
    End Function

#End Region

#Region "Event Handler Registration"


#End Region

#Region "Detach"

#End Region

#Region "Equality"

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True

        ' Only another MOPValueEchelonPerformanceMeasure can compare equal; the values are then
        ' compared with ResponseFunction's operator.
        Dim otherPM = TryCast(obj, MOPValueEchelonPerformanceMeasure)
        If otherPM Is Nothing Then Return False

        Return CType(Me, ResponseFunction) = CType(otherPM, ResponseFunction)
    End Function

    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True

        Dim otherPM = TryCast(other, MOPValueEchelonPerformanceMeasure)
        If otherPM Is Nothing Then Return False

        Return MyBase.Equals(otherPM, idMap)
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True

        Dim otherPM = TryCast(other, MOPValueEchelonPerformanceMeasure)
        If otherPM Is Nothing Then Return False

        Return MyBase.NonGUIDEquals(otherPM)
    End Function

#End Region

#Region "Serialization"

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        ' The base load runs first and sets StringID, which the name check below inspects.
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        'if the name is a typo, we change it to make sure subnodes can stil reference it.
        If StringID <> NAME Then
            ' The warning records the name as loaded, before ResetStringID replaces it with NAME.
            errLog.AddEntry(LogCategories.Warning, "The loaded name for the " & TypeName & " was """ & StringID & """.  The name is now required to be ""MOP Value"" and so has been reset.")
            ResetStringID(NAME)
        End If

        Return errLog
    End Function

#End Region


    ''' <summary>
    ''' All three installers follow the same rule. When the matching Use flag is off, the stored
    ''' data is cleared; otherwise the default is assigned over the whole DateRange of
    ''' myTimeProvider, with changes recorded in undos.
    ''' </summary>
    Protected Overrides Sub InstallDefaultCumulativeResponseData(undos As IUndoPack)
        If Not UseCumulativeResponses Then
            ClearCumulativeResponseData(undos)
        Else
            CumulativeResponseData(myTimeProvider.DateRange, undos) = Me.DefaultCumulativeResponseData
        End If
    End Sub

    Protected Overrides Sub InstallDefaultPeriodResponseData(undos As IUndoPack)
        If Not UsePeriodResponses Then
            ClearPeriodResponseData(undos)
        Else
            PeriodResponseData(myTimeProvider.DateRange, undos) = Me.DefaultPeriodResponseData
        End If
    End Sub

    Protected Overrides Sub InstallDefaultSingleValueResponseData(undos As IUndoPack)
        If Not UseSingleValueResponse Then
            ' Unlike the period and cumulative clears, clearing the single value takes no undo
            ' pack.
            ClearSingleValueResponseData()
        Else
            SingleValueResponseData(undos) = Me.DefaultSingleValueResponseData
        End If
    End Sub

#Region "Event Handlers"

    'name change restriction
    Private Sub me_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' Cancels every rename attempt, whatever the proposed value.
        args.CancelWithReason("The " & TypeName & " name is fixed.  While some of its properties can be changed, its name cannot.")
    End Sub

    'change units
    Private Sub me_ChangingUnits(who As ResponseFunction, args As ModifyingValueEventArgs(Of String)) Handles Me.ChangingUnits
        Return
    End Sub

#Region "Evaluation Mode"

    'ensure that the analysis evaluation mode cannot be set to internal if both a single value and cumulative response simultaneously activated
    Private Sub me_ChangingEvaluationMode(sender As ResponseFunction, args As ModifyingValueEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangingEvaluationMode
        ' Only warns; the actual removal happens in the Changed handler after the mode change is
        ' accepted.
        If args.NewValue = ResponseFunction.EvaluationModeEnum.Internal Then
            If Me.UseSingleValueResponse AndAlso Me.UseCumulativeResponses Then args.Log.AddEntry(LogCategories.Warning, "Since single value and cumulative responses cannot be used at the same time on an internally evaluated MOP performance measure, making this change will result in removal of the single value response information.")
        End If
    End Sub

    Private Sub me_ChangedEvaluationMode(sender As ResponseFunction, args As ModifiedValueWithUndoEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangedEvaluationMode
        If args.NewValue = ResponseFunction.EvaluationModeEnum.Internal Then
            ' Writes into the same undo pack as the mode change, so undoing the switch to internal
            ' also restores the single value flag.
            If Me.UseSingleValueResponse AndAlso Me.UseCumulativeResponses Then Me.UseSingleValueResponse(args.UndoPack) = False
        End If
    End Sub

#End Region

#Region "Cumulative"

    'ensure that the cumulative and single value responses cannot be simultaneously set which generally leads to problems w.r.t. undoing constraints duplicating values
    Private Sub me_ChangingUseCumulativeResponses(sender As ResponseFunction, args As ModifyingValueEventArgs(Of Boolean)) Handles Me.ChangingUseCumulativeResponses
        ' Only enabling is checked; disabling is always allowed. For example, a new measure
        ' (single value on, internal mode) refuses UseCumulativeResponses = True until its single
        ' value is switched off, while under a non-internal mode the same change goes through.
        If args.NewValue Then
            'NOTE: some constraint types can use cumulative values without single values simultaneously however this is an error check.  
            If UseSingleValueResponse AndAlso Me.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal Then args.CancelWithReason(FirstCharUpper(GetTypeAndIDString) & " is set to use single value limits and therefore cannot be set to use cumulative also since the single value of a constraint is the final accumulated value when evaluated internally.  The result would be ""double counting"" that final value thus placing an undo emphasis on it in any optimization.  If you want to use cumulative responses, first disable the single value response.  Note that this restriction does not hold for non-internally evaluated responses.")
        End If
    End Sub

#End Region

#Region "Single Value"

    Private Sub me_ChangingUseSingleValueResponse(sender As ResponseFunction, args As ModifyingValueEventArgs(Of Boolean)) Handles Me.ChangingUseSingleValueResponse
        ' Mirrors the cumulative check: enabling the single value is cancelled while cumulative
        ' responses are on under internal evaluation.
        If args.NewValue Then
            'NOTE: some constraint types can use cumulative values without single values simultaneously however this is an error check.  
            If UseCumulativeResponses AndAlso Me.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal Then args.CancelWithReason(FirstCharUpper(GetTypeAndIDString) & " is set to use cumulative value limits and therefore cannot be set to use single value also since the single value of a constraint is the final accumulated value when evaluated internally.  The result would be ""double counting"" that final value thus placing an undo emphasis on it in any optimization.  If you want to use the single value response, first disable the cumulative value responses.  Note that this restriction does not hold for non-internally evaluated responses.")
        End If
    End Sub

#End Region

#End Region

#Region "Constructors"

    Public Sub New(forFunc As EchelonFunction)
        ' Defaults are empty units, maximize, period responses on, cumulative off, single value on
        ' and the base default of internal evaluation. This already satisfies the single value and
        ' cumulative exclusion.
        MyBase.New(forFunc, MOPValueEchelonPerformanceMeasure.NAME, "", ImprovementType.MAXIMIZE, True, False, True)
    End Sub

    ''' <summary>
    ''' Copy constructor
    ''' </summary>
    ''' <param name="copy">The EchelonPerformanceMeasure to copy</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal copy As MOPValueEchelonPerformanceMeasure, ByVal forFunc As EchelonFunction, Optional copyUID As Boolean = True)
        ' Binds the copy to forFunc; copyUID defaults to True here.
        MyBase.New(copy, forFunc, copyUID)
    End Sub

    ''' <summary>
    ''' Copy constructor
    ''' </summary>
    ''' <param name="copy">The EchelonPerformanceMeasure to copy</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal copy As MOPValueEchelonPerformanceMeasure, Optional copyUID As Boolean = False)
        ' The copy stays with the source's owning function.
        MyBase.New(copy, copyUID)
    End Sub

#End Region


End Class
