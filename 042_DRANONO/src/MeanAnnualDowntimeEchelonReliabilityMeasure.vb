' Defines an echelon reliability measure whose name, units and response flags are pinned to fixed
' values. Handlers on the instance's own change events refuse renames, refuse new units and refuse
' negative limits or objectives. A switch to internal evaluation clears the cumulative and single
' value flags. Deserialize repairs any loaded setting that differs from the fixed ones, logging an
' error for each repair.
Imports Common.Events
Imports Common.Util
Imports Common.Entities
Imports Common.Logging
Imports Common.Collections
Imports Common.Serialization
Imports Common.Identified
Imports Common

<TypeNameAttribute("annual downtime echelon reliability measure")>
Public Class MeanAnnualDowntimeEchelonReliabilityMeasure
    Inherits EchelonReliabilityMeasure

    ''' <summary>
    ''' Deserialize resets any other loaded units to this value, and the units change handler
    ''' refuses any different value.
    ''' </summary>
    Public Const UNITS_FIXED As String = "Hours/Year"
    ''' <summary>
    ''' Passed as the name by the main constructor and restored by Deserialize; the string ID
    ''' handler refuses every rename.
    ''' </summary>
    Public Const NAME As String = "Annual Downtime"

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of MeanAnnualDowntimeEchelonReliabilityMeasure)(Me, "Name")
        End Get
    End Property
    Public Overrides ReadOnly Property Baseline As Double
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Maximize is not refused here. An error entry is added and the same log goes on to the base
    ''' check, which decides acceptance.
    ''' </summary>
    Public Overrides Function TestImprovementType(potential As ImprovementType, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        If potential = ImprovementType.MAXIMIZE Then
            errLog.AddEntry(LogCategories.ERROR, "An improvement type of Maximize for " & GetTypeAndIDString() & " is generally not desirable.")
        End If
        Return MyBase.TestImprovementType(potential, errLog)
    End Function

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New MeanAnnualDowntimeEchelonReliabilityMeasure(Me, copyUID)
    End Function

    ''' <summary>
    ''' The False default here is passed explicitly, so it overrides the True default of the
    ''' matching copy constructor.
    ''' </summary>
    Public Overrides Function Clone(forFunc As EchelonFunction, Optional copyUID As Boolean = False) As EchelonReliabilityMeasure
        Return New MeanAnnualDowntimeEchelonReliabilityMeasure(Me, forFunc, copyUID)
    End Function

    ''' <summary>
    ''' Builds a fresh response around an empty per-interval map, sized by the time provider's
    ''' interval count, with a zero total; nothing in this method computes a downtime value.
    ''' </summary>
    Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
        Dim respByTime As New DateRangeMap(Of Double)(myTimeProvider.NumTimeIntervals, True)   'Failure rate could be any value, and based on a given set of upgrades so there's no clear 0.

        'NOTE: internally evaluated reliability measure have their responses set when changes occur (functions set, effectiveness settings set, Reliability changes on the SystemElement, etc.)
        Dim totalResp As Double = 0   'Value isn't really relevant
        Dim fullTfRange As IReadOnlySortedIndexSet(Of DateRange) = mySOS.EnumerateTimeframeRanges()

        Dim res = New Response(Nothing, respByTime, totalResp)
        ' The response is stored under this measure in the configuration's set for this echelon
        ' only when installResp is true and a configuration was given; otherwise the caller gets
        ' an unattached result.
        If installResp AndAlso config IsNot Nothing Then config.EchelonResponse(myEchelon).Response(Me) = res
        Return res
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True

        ' Nothing or any other type yields False; a same-typed object is compared with this
        ' class's = operator.
        Dim otherN = TryCast(obj, MeanAnnualDowntimeEchelonReliabilityMeasure)

        Return otherN IsNot Nothing AndAlso Me = otherN
    End Function

    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim otherN = TryCast(other, MeanAnnualDowntimeEchelonReliabilityMeasure)
        ' The cast only filters by type; the base class does the comparison on the original
        ' argument, using the ID map.
        Return otherN IsNot Nothing AndAlso MyBase.Equals(other, idMap)
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim otherN = TryCast(other, MeanAnnualDowntimeEchelonReliabilityMeasure)
        Return otherN IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)
    End Function

    ''' <summary>
    ''' The five checks are independent, so a file with wrong units and a true single value flag
    ''' gives two error entries and two resets. Each repair uses a Reset method rather than the
    ''' setters that raise change events.
    ''' </summary>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        If Units <> UNITS_FIXED Then
            errLog.AddEntry(LogCategories.ERROR, "The loaded units for the " & TypeName & " was """ & Units & """.  The units are now required to be """ & UNITS_FIXED & """ and so have been reset.")
            ResetUnits(UNITS_FIXED)
        End If

        If StringID <> NAME Then
            errLog.AddEntry(LogCategories.ERROR, "The loaded name for the " & TypeName & " was """ & StringID & """.  The name is now required to be """ & NAME & """ and so has been reset.")
            ResetStringID(NAME)
        End If

        If UseCumulativeResponses Then
            errLog.AddEntry(LogCategories.ERROR, "The loaded flag for use of cumulative responses for the " & TypeName & " was true.  This flag is required to be false and so has been reset.")
            ResetUseCumulativeResponses(False)
        End If

        If Not UsePeriodResponses Then
            errLog.AddEntry(LogCategories.ERROR, "The loaded flag for use of period responses for the " & TypeName & " was false.  This flag is required to be true and so has been reset.")
            ResetUsePeriodResponses(True)
        End If

        If UseSingleValueResponse Then
            errLog.AddEntry(LogCategories.ERROR, "The loaded flag for use of the single value response for the " & TypeName & " was true.  This flag is required to be false and so has been reset.")
            ResetUseSingleValueResponse(False)
        End If

        Return errLog
    End Function

    Private Sub me_ChangingEvaluationMode(sender As ResponseFunction, args As ModifyingValueEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangingEvaluationMode
        ' This reads as Internal and (cumulative or single value), so only a change to the
        ' internal mode warns. The change is never cancelled here.
        If args.NewValue = ResponseFunction.EvaluationModeEnum.Internal AndAlso (UseCumulativeResponses OrElse UseSingleValueResponse) Then
            args.Log.AddEntry(LogCategories.ERROR, "Use of cumulative and single value responses is not supported for an internally evaluated Mean Annual Downtime reliability measure.  If you accept this change, cumulative and single value response data will be removed.")
        End If
    End Sub

    ''' <summary>
    ''' Runs after the mode has changed, and both flag changes are given the change's undo pack.
    ''' Switching to any mode other than Internal leaves the flags untouched.
    ''' </summary>
    Private Sub me_ChangedEvaluationMode(sender As ResponseFunction, args As ModifiedValueWithUndoEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangedEvaluationMode
        If args.NewValue = ResponseFunction.EvaluationModeEnum.Internal Then
            SetUseCumulativeResponses(False, args.UndoPack)
            SetUseSingleValueResponse(False, args.UndoPack)
        End If
    End Sub

    Private Sub me_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' No comparison with the new value is made, so even setting the current name again is
        ' cancelled.
        args.CancelWithReason("The " & TypeName & " name is fixed.  While some of its properties can be changed, its name cannot.")
    End Sub
    Private Sub me_ChangingUnits(who As ResponseFunction, args As ModifyingValueEventArgs(Of String)) Handles Me.ChangingUnits
        ' Re-setting the same units is let through; any other value is cancelled.
        If args.NewValue <> Units Then
            args.CancelWithReason("The units of the " & GetTypeAndIDString() & " cannot be changed.")
        End If
    End Sub

    ''' <summary>
    ''' One handler guards both period and cumulative data. A Nothing value is not checked, and zero
    ''' passes; a limit of 2 with an objective of -0.5 is refused.
    ''' </summary>
    Private Sub me_ChangingLimObj(who As ResponseFunction, args As ModifyingDependentValueEventArgs(Of DateRange, ResponseData)) Handles Me.ChangingPeriodResponseData, Me.ChangingCumulativeResponseData
        If args.NewValue Is Nothing Then Exit Sub

        If args.NewValue.Limit < 0 OrElse args.NewValue.Objective < 0 Then
            args.CancelWithReason("Annual Downtime limit and objective values must be greater than or equal to 0.")
        End If
    End Sub

    Public Sub New(forFunc As EchelonFunction)
        MyBase.New(forFunc, NAME, UNITS_FIXED, ImprovementType.MINIMIZE, True, False, False, ResponseFunction.EvaluationModeEnum.Internal)

        InstallAllDefaultResponseData()
    End Sub

    ''' <summary>
    ''' copyUID defaults to True here but to False in the other copy constructor.
    ''' </summary>
    Public Sub New(copy As MeanAnnualDowntimeEchelonReliabilityMeasure, forFunc As EchelonFunction, Optional copyUID As Boolean = True)
        MyBase.New(copy, forFunc, copyUID)
    End Sub

    Public Sub New(copy As MeanAnnualDowntimeEchelonReliabilityMeasure, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub
End Class
