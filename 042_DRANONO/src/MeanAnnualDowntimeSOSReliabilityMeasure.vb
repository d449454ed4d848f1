Imports System.ComponentModel
Imports Common
Imports Common.Collections
Imports Common.Serialization
Imports Common.Logging
Imports Common.Undoing
Imports Common.Entities
Imports Common.Events
Imports Common.Identified

''' <summary>
''' Annual downtime measure with the fixed name "Annual Downtime" and fixed "Hours/Year" units.
''' Users enter its values, so Evaluate returns an empty response. Limits and objectives may not
''' be negative.
''' </summary>
<Common.Util.TypeNameAttribute("annual downtime system of systems reliability measure")>
Public Class MeanAnnualDowntimeSOSReliabilityMeasure
    Inherits SOSReliabilityMeasure

    Public Const UNITS_FIXED As String = "Hours/Year"
    Public Const NAME As String = "Annual Downtime"


#Region "Identified Approach"

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of MeanAnnualDowntimeSOSReliabilityMeasure)(Me, "Name")
        End Get
    End Property

#End Region

    Public Overrides ReadOnly Property PreferredFormat As String
        Get
            ' Units are appended after the number, so 8.75 shows as "8.75 Hours/Year" and
            ' 1234.5 as "1,234.50 Hours/Year".
            Return "#,##0.00 " & Units
        End Get
    End Property


    Public Overrides ReadOnly Property Baseline As Double
        Get
            Return 0.0
        End Get
    End Property

    Public Overrides Function TestImprovementType(ByVal potential As ImprovementType, Optional ByVal errLog As Log = Nothing) As Log
        ' validate the log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        If potential = ImprovementType.Maximize Then
            ' Only a warning; the base call decides the returned result.
            errLog.AddEntry(LogCategories.Warning, $"An improvement type of Maximize for {GetTypeAndIDString()} is generally not desirable.", Nothing)
        End If

        ' return whatever the parent function returns
        Return MyBase.TestImprovementType(potential, errLog)
    End Function

#Region "Clone Approach"

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New MeanAnnualDowntimeSOSReliabilityMeasure(Me, copyUID)
    End Function

    ''' <summary>
    ''' copyUID defaults to False here, while the copy constructor it calls defaults to True.
    ''' </summary>
    Public Overrides Function Clone(forFunc As SOSFunction, Optional copyUID As Boolean = False) As SOSReliabilityMeasure
        Return New MeanAnnualDowntimeSOSReliabilityMeasure(Me, forFunc, copyUID)
    End Function

#End Region

    Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
        ' Annual downtime is now a user given measure, not evaluated
        Dim periodDat As DateRangeMap(Of Double) = New DateRangeMap(Of Double)(mySOS.NumTimeIntervals, True)

        ' get cumulative responses
        Dim cumulVal As Double = 0.0

        ' determine which timeframels need to show results in my function
        Dim timeframes As IReadOnlySortedIndexSet(Of DateRange) = mySOS.EnumerateTimeframeRanges()
        ' Empty response: no event, nothing written into the period map, cumulative value 0.
        Dim evalResp As Response = New Response(Nothing, periodDat, cumulVal)

        ' install the responses, if we were given a config
        If installResp AndAlso config IsNot Nothing Then
            config.Response(Me) = evalResp
        End If

        Return evalResp
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then
            Return True
        Else
            Dim asMTTR As MeanAnnualDowntimeSOSReliabilityMeasure = TryCast(obj, MeanAnnualDowntimeSOSReliabilityMeasure)
            Return asMTTR IsNot Nothing AndAlso Me = asMTTR
        End If
    End Function

    Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then
            Return True
        Else
            Dim asMTTR As MeanAnnualDowntimeSOSReliabilityMeasure = TryCast(other, MeanAnnualDowntimeSOSReliabilityMeasure)
            ' The type check stops a different measure kind with equal base state from
            ' comparing equal.
            Return asMTTR IsNot Nothing AndAlso MyBase.Equals(other, idMap)
        End If
    End Function

    Public Overloads Overrides Function NonGUIDEquals(other As Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then
            Return True
        Else
            Dim asMTTR As MeanAnnualDowntimeSOSReliabilityMeasure = TryCast(other, MeanAnnualDowntimeSOSReliabilityMeasure)
            Return asMTTR IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)
        End If
    End Function

#Region "Serializable Approach"

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        ' let the parent load stuff
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        If Units <> UNITS_FIXED Then
            errLog.AddEntry(LogCategories.Warning, $"The loaded units for the {TypeName} was ""{Units}"".  The units are now required to be ""{UNITS_FIXED}"" and so have been reset.", Nothing)
            ResetUnits(UNITS_FIXED)
        End If

        ' enforce my name always being Annual Downtime
        If StringID <> NAME Then
            errLog.AddEntry(LogCategories.Warning, $"The loaded name for the {TypeName} was ""{StringID}"".  The name is now required to be ""{NAME}"" and so has been reset.", Nothing)
            ResetStringID(NAME)
        End If

        Return errLog
    End Function

#End Region

    ''' <summary>
    ''' Only warns; the switch to Internal still happens, and me_ChangedEvaluationMode removes
    ''' the data.
    ''' </summary>
    Private Sub me_ChangingEvaluationMode(sender As ResponseFunction, args As ModifyingValueEventArgs(Of EvaluationModeEnum)) Handles Me.ChangingEvaluationMode
        ' We currently do not support using cumulative evaluation mode otherwise we need to define what each cumulative state means
        ' Single value mode is also not supported as it would be difficult to specify 
        ' Another exception is that the component is using internal evaluation method, in that case user should have the ability to use single value as the overall value, otherwise pure availability 
        If args.NewValue = EvaluationModeEnum.Internal AndAlso (UseCumulativeResponses OrElse UseSingleValueResponse) Then
            ' In this case it is ok, as we will get rid of the cumulative data
            args.Log.AddEntry(LogCategories.Warning, $"Use of cumulative and single value responses is not supported for an internally evaluated Mean Annual Downtime reliability measure.  " &
                              $"If you accept this change, cumulative and single value response data will be removed.", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Both response kinds are turned off within the change's undo pack, so undoing the mode
    ''' restores them.
    ''' </summary>
    Private Sub me_ChangedEvaluationMode(sender As ResponseFunction, args As ModifiedValueWithUndoEventArgs(Of EvaluationModeEnum)) Handles Me.ChangedEvaluationMode
        If args.NewValue = EvaluationModeEnum.Internal Then
            SetUseCumulativeResponses(False, args.UndoPack, False)
            SetUseSingleValueResponse(False, args.UndoPack, False)
        End If
    End Sub

    Private Sub me_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' Every rename is cancelled, even to the same text; only ResetStringID in Deserialize
        ' sets the name.
        args.CancelWithReason($"The {TypeName} name is fixed.  While some of its properties can be changed, its name cannot.", LogCategories.Error)
    End Sub

    Private Sub me_ChangingUnits(who As ResponseFunction, args As ModifyingValueEventArgs(Of String)) Handles Me.ChangingUnits
        ' Re-setting the same units passes; only a change is cancelled.
        If args.NewValue <> Units Then
            args.CancelWithReason($"The units of the {GetTypeAndIDString()} cannot be changed.", LogCategories.Error)
        End If
    End Sub

    ''' <summary>
    ''' One handler guards both period and cumulative response data. A null new value is allowed
    ''' through so data can be cleared, and zero is accepted. A limit or objective of -0.5 is
    ''' cancelled.
    ''' </summary>
    Private Sub me_ChangingLimObj(who As ResponseFunction, args As ModifyingDependentValueEventArgs(Of DateRange, ResponseData)) Handles Me.ChangingPeriodResponseData, Me.ChangingCumulativeResponseData
        If args.NewValue Is Nothing Then Exit Sub
        If args.NewValue.Limit < 0.0 OrElse args.NewValue.Objective < 0.0 Then
            args.CancelWithReason($"{NAME} limit and objective values must be greater than or equal to 0.", LogCategories.Error)
        End If
    End Sub

    ''' <summary>
    ''' Constructor to specify a system of systems annual downtime reliability measure elements.
    ''' </summary>
    ''' <param name="forFunc"> The function the reliability measure will correspond to </param>
    Public Sub New(ByVal forFunc As SOSFunction)
        ' The base flags differ from the other two measures here (True, False, False).
        MyBase.New(forFunc, NAME, UNITS_FIXED, ImprovementType.Minimize, True, False, False, EvaluationModeEnum.Internal)
        ' Runs after the base constructor, so defaults are installed once name, units and
        ' flags are set.
        InstallAllDefaultResponseData()
    End Sub

    ''' <summary>
    ''' Creates a reliability measure based on the given prototype.
    ''' </summary>
    ''' <param name="proto">The prototype for the new measure to have</param>
    ''' <param name="forFunc">The function the measure is for</param>
    Public Sub New(proto As SystemOfSystems.ReliabilityMeasurePrototype, forFunc As SOSFunction)
        ' Chaining sets the fixed name, units, Minimize and the default response data before
        ' the prototype's improvement type replaces Minimize.
        Me.New(forFunc)
        ' the type name, units, and name are fixed, so don't use them
        Me.ImprovementType = proto.ImprovementType
    End Sub

    ''' <summary>
    ''' Copy constructor.
    ''' </summary>
    ''' <param name="copy">The reliability function to copy</param>
    ''' <param name="forFunc">The function the measure is for</param>
    ''' <param name="copyUID">Whether to copy the UID or make a new one</param>
    Public Sub New(ByVal copy As MeanAnnualDowntimeSOSReliabilityMeasure, forFunc As SOSFunction, Optional copyUID As Boolean = True)
        MyBase.New(copy, forFunc, copyUID)
    End Sub

    ''' <summary>
    ''' Copy constructor without specifying the parent.
    ''' </summary>
    ''' <param name="copy">The function to copy</param>
    ''' <param name="copyUID">Whether to copy the UID or make a new one</param>
    Public Sub New(ByVal copy As MeanAnnualDowntimeSOSReliabilityMeasure, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub

End Class
