' Defines a mean downtime measure for an echelon whose name, units, improvement type and response
' flags are set by the main constructor and kept fixed afterwards. The instance handles its own
' change events: a rename is always cancelled, a units change is cancelled unless the value is
' unchanged, and a negative limit or objective is cancelled. When the evaluation mode becomes
' Internal, the cumulative and single value flags are cleared. Deserialize logs and resets each
' loaded value that breaks these rules.
Imports Common.Events
Imports Common.Util
Imports Common.Entities
Imports Common.Logging
Imports Common.Collections
Imports Common.Serialization
Imports Common.Identified
Imports Common

<TypeNameAttribute("mean downtime echelon reliability measure")>
Public Class MeanDowntimeEchelonReliabilityMeasure
    Inherits EchelonReliabilityMeasure

    ''' <summary>
    ''' Deserialize enforces this value, and the units change handler blocks every other one.
    ''' </summary>
    Public Const UNITS_FIXED As String = "Hours/Failure"
    ''' <summary>
    ''' This is the only name an instance keeps, since Deserialize restores it and the rename
    ''' handler cancels all changes.
    ''' </summary>
    Public Const NAME As String = "Mean Downtime"

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of MeanDowntimeEchelonReliabilityMeasure)(Me, "Name")
        End Get
    End Property
    Public Overrides ReadOnly Property Baseline As Double
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' A Maximize request only adds an error entry; the decision itself comes from the base class's
    ''' check, on the same log.
    ''' </summary>
    Public Overrides Function TestImprovementType(potential As ImprovementType, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        If potential = ImprovementType.MAXIMIZE Then
            errLog.AddEntry(LogCategories.ERROR, "An improvement type of Maximize for " & GetTypeAndIDString() & " is generally not desirable.")
        End If
        Return MyBase.TestImprovementType(potential, errLog)
    End Function

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New MeanDowntimeEchelonReliabilityMeasure(Me, copyUID)
    End Function

    ''' <summary>
    ''' Because this overload passes copyUID explicitly, its False default applies instead of the
    ''' copy constructor's True default.
    ''' </summary>
    Public Overrides Function Clone(forFunc As EchelonFunction, Optional copyUID As Boolean = False) As EchelonReliabilityMeasure
        Return New MeanDowntimeEchelonReliabilityMeasure(Me, forFunc, copyUID)
    End Function

    ''' <summary>
    ''' The response holds an empty per-interval map sized by the time provider's interval count and
    ''' a total of zero; no downtime is computed here.
    ''' </summary>
    Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
        Dim respByTime As New DateRangeMap(Of Double)(myTimeProvider.NumTimeIntervals, True)   'Failure rate could be any value, and based on a given set of upgrades so there's no clear 0.

        'NOTE: internally evaluated reliability measure have their responses set when changes occur (functions set, effectiveness settings set, Reliability changes on the SystemElement, etc.)
        Dim totalResp As Double = 0   'Value isn't really relevant
        Dim fullTfRange As IReadOnlySortedIndexSet(Of DateRange) = mySOS.EnumerateTimeframeRanges()

        Dim res = New Response(Nothing, respByTime, totalResp)
        ' Installs the response under this measure in the echelon's response set only when
        ' installResp is true and config is not Nothing; otherwise it is just returned.
        If installResp AndAlso config IsNot Nothing Then config.EchelonResponse(myEchelon).Response(Me) = res
        Return res
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True

        ' The cast rejects Nothing and other types before the = operator compares two instances of
        ' this class.
        Dim otherN = TryCast(obj, MeanDowntimeEchelonReliabilityMeasure)

        Return otherN IsNot Nothing AndAlso Me = otherN
    End Function

    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim otherN = TryCast(other, MeanDowntimeEchelonReliabilityMeasure)
        ' Only the type is tested here; the base class compares the original argument using the ID
        ' map.
        Return otherN IsNot Nothing AndAlso MyBase.Equals(other, idMap)
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim otherN = TryCast(other, MeanDowntimeEchelonReliabilityMeasure)
        Return otherN IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)
    End Function

    ''' <summary>
    ''' Each mismatch is handled on its own: for example, a loaded false period flag and a different
    ''' name give two error entries and two resets. The Reset methods are used rather than the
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
        ' The condition requires Internal with either the cumulative or the single value
        ' flag set. It only logs and never cancels.
        If args.NewValue = ResponseFunction.EvaluationModeEnum.Internal AndAlso (UseCumulativeResponses OrElse UseSingleValueResponse) Then
            args.Log.AddEntry(LogCategories.ERROR, "Use of cumulative and single value responses is not supported for an internally evaluated Mean Downtime reliability measure.  If you accept this change, cumulative and single value response data will be removed.")
        End If
    End Sub

    ''' <summary>
    ''' The flag changes are given the same undo pack as the mode change; other target modes change
    ''' nothing.
    ''' </summary>
    Private Sub me_ChangedEvaluationMode(sender As ResponseFunction, args As ModifiedValueWithUndoEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangedEvaluationMode
        If args.NewValue = ResponseFunction.EvaluationModeEnum.Internal Then
            SetUseCumulativeResponses(False, args.UndoPack)
            SetUseSingleValueResponse(False, args.UndoPack)
        End If
    End Sub

    Private Sub me_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' The new value is never compared with the current name, so every rename is cancelled.
        args.CancelWithReason("The " & TypeName & " name is fixed.  While some of its properties can be changed, its name cannot.")
    End Sub
    Private Sub me_ChangingUnits(who As ResponseFunction, args As ModifyingValueEventArgs(Of String)) Handles Me.ChangingUnits
        ' Only a value different from the current units is cancelled.
        If args.NewValue <> Units Then
            args.CancelWithReason("The units of the " & GetTypeAndIDString() & " cannot be changed.")
        End If
    End Sub

    ''' <summary>
    ''' Covers both period and cumulative data. A Nothing value skips the check; a zero limit
    ''' passes, while a limit of -1 or any negative objective cancels the change.
    ''' </summary>
    Private Sub me_ChangingLimObj(who As ResponseFunction, args As ModifyingDependentValueEventArgs(Of DateRange, ResponseData)) Handles Me.ChangingPeriodResponseData, Me.ChangingCumulativeResponseData
        If args.NewValue Is Nothing Then Exit Sub

        If args.NewValue.Limit < 0 OrElse args.NewValue.Objective < 0 Then
            args.CancelWithReason("Mean Downtime limit and objective values must be greater than or equal to 0.")
        End If
    End Sub

    ''' <summary>
    ''' Passes the fixed name and units, Minimize and internal evaluation to the base class, then
    ''' installs default response data.
    ''' </summary>
    Public Sub New(forFunc As EchelonFunction)
        MyBase.New(forFunc, NAME, UNITS_FIXED, ImprovementType.MINIMIZE, True, False, False, ResponseFunction.EvaluationModeEnum.Internal)

        InstallAllDefaultResponseData()
    End Sub

    ''' <summary>
    ''' Unlike the other copy constructor, copyUID defaults to True here.
    ''' </summary>
    Public Sub New(copy As MeanDowntimeEchelonReliabilityMeasure, forFunc As EchelonFunction, Optional copyUID As Boolean = True)
        MyBase.New(copy, forFunc, copyUID)
    End Sub

    Public Sub New(copy As MeanDowntimeEchelonReliabilityMeasure, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub
End Class
