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
''' Availability measure with a fixed name and fixed "%" units. Users enter its values, so
''' Evaluate builds an empty response instead of computing one. Choosing Minimize only draws a
''' warning.
''' </summary>
<Common.Util.TypeNameAttribute("availability system of systems reliability measure")>
Public Class AvailabilitySOSReliabilityMeasure
    Inherits SOSReliabilityMeasure


    Public Const UNITS_FIXED As String = "%"
    Public Const NAME As String = "Availability"


#Region "Identified Approach"

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of AvailabilitySOSReliabilityMeasure)(Me, "Name")
        End Get
    End Property

#End Region

    Public Overrides ReadOnly Property PreferredFormat As String
        Get
            ' The standard percent format multiplies by 100 and shows two decimals, so
            ' availability is held as a fraction: 0.95 shows as 95.00 %.
            Return "P2"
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

        ' availability should probably be maximized but it's possible 
        ' a user would want to minimize it to make the system appear better
        ' i.e. improved availability means higher cost to customers
        If potential = ImprovementType.Minimize Then
            ' Only a warning; acceptance of the improvement type is left to the base call.
            errLog.AddEntry(LogCategories.Warning, $"An improvement type of Minimize for {GetTypeAndIDString()} is generally not desirable.", Nothing)
        End If

        ' return whatever the parent function returns
        Return MyBase.TestImprovementType(potential, errLog)
    End Function

#Region "Clone Approach"

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New AvailabilitySOSReliabilityMeasure(Me, copyUID)
    End Function

    ''' <summary>
    ''' copyUID defaults to False here, so the clone gets a new UID unless asked. The copy
    ''' constructor it calls defaults to True.
    ''' </summary>
    Public Overrides Function Clone(forFunc As SOSFunction, Optional copyUID As Boolean = False) As SOSReliabilityMeasure
        Return New AvailabilitySOSReliabilityMeasure(Me, forFunc, copyUID)
    End Function

#End Region

    Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
        ' Availability is now a user given measure, not evaluated
        Dim periodDat As DateRangeMap(Of Double) = New DateRangeMap(Of Double)(mySOS.NumTimeIntervals, True)

        ' get cumulative responses
        Dim cumulVal As Double = 0.0

        ' determine which timeframels need to show results in my function
        Dim timeframes As IReadOnlySortedIndexSet(Of DateRange) = mySOS.EnumerateTimeframeRanges()
        ' The response has no event and a cumulative value of 0, and nothing is written into
        ' the period map here.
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
            Dim asAva As AvailabilitySOSReliabilityMeasure = TryCast(obj, AvailabilitySOSReliabilityMeasure)
            ' Objects of other types, including the other reliability measures, fail the
            ' TryCast and compare unequal.
            Return asAva IsNot Nothing AndAlso Me = asAva
        End If
    End Function

    Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then
            Return True
        Else
            Dim asAva As AvailabilitySOSReliabilityMeasure = TryCast(other, AvailabilitySOSReliabilityMeasure)
            ' The type check keeps measures of different kinds from matching even when their
            ' base state is equal.
            Return asAva IsNot Nothing AndAlso MyBase.Equals(other, idMap)
        End If
    End Function

    Public Overloads Overrides Function NonGUIDEquals(other As Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then
            Return True
        Else
            Dim asAva As AvailabilitySOSReliabilityMeasure = TryCast(other, AvailabilitySOSReliabilityMeasure)
            Return asAva IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)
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

        ' enforce my name always being Availability
        If StringID <> NAME Then
            errLog.AddEntry(LogCategories.Warning, $"The loaded name for the {TypeName} was ""{StringID}"".  The name is now required to be ""{NAME}"" and so has been reset.", Nothing)
            ResetStringID(NAME)
        End If

        Return errLog
    End Function

#End Region

    Protected Overrides ReadOnly Property DefaultSingleValueResponseData As ResponseData
        Get
            ' Same argument order as the cumulative defaults below, where the second and third
            ' values are passed as the limit and objective.
            Return New ResponseFunction.ResponseDataImpl(1.0, 0.9, 1.0, StiffnessLevel.Hard, ValueBeyondObjective.Medium)
        End Get
    End Property

    ''' <summary>
    ''' Each timeframe gets a running default that grows by the same step, so later timeframes
    ''' hold the sum so far. For three timeframes the limits are 0.95, 1.90 and 2.85 and the
    ''' objectives are 1.0, 2.0 and 3.0. With cumulative responses off, any stored cumulative
    ''' data is cleared through the undo pack instead.
    ''' </summary>
    Protected Overrides Sub InstallDefaultCumulativeResponseData(undos As IUndoPack)
        If UseCumulativeResponses Then
            Dim currLim As Double = 0.95
            Dim currObj As Double = 1.0
            For Each it As DateRange In myTimeProvider.EnumerateTimeframeRanges()
                CumulativeResponseData(it, undos) = New ResponseFunction.ResponseDataImpl(1.0, currLim, currObj, StiffnessLevel.Hard, ValueBeyondObjective.Medium)
                currLim += 0.95
                currObj += 1.0
            Next
        Else
            ClearCumulativeResponseData(undos)
        End If
    End Sub

    ''' <summary>
    ''' This handler only warns and never cancels, so the switch to Internal goes ahead. The
    ''' removal it announces is done in me_ChangedEvaluationMode.
    ''' </summary>
    Private Sub me_ChangingEvaluationMode(sender As ResponseFunction, args As ModifyingValueEventArgs(Of EvaluationModeEnum)) Handles Me.ChangingEvaluationMode
        ' We currently do not support using cumulative evaluation mode otherwise we need to define what each cumulative state means
        ' Single value mode is also not supported as it would be difficult to specify 
        ' Another exception is that the component is using internal evaluation method, in that case user should have the ability to use single value as the overall value, otherwise pure availability 
        If args.NewValue = EvaluationModeEnum.Internal AndAlso (UseCumulativeResponses OrElse UseSingleValueResponse) Then
            ' In this case it is ok, as we will get rid of the cumulative data
            args.Log.AddEntry(LogCategories.Warning, $"Use of cumulative and single value responses is not supported for an internally evaluated Availability reliability measure.  " &
                              $"If you accept this change, cumulative and single value response data will be removed.", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Switching to Internal turns off both cumulative and single-value responses. The change
    ''' goes into the same undo pack, so undoing the mode change brings them back.
    ''' </summary>
    Private Sub me_ChangedEvaluationMode(sender As ResponseFunction, args As ModifiedValueWithUndoEventArgs(Of EvaluationModeEnum)) Handles Me.ChangedEvaluationMode
        If args.NewValue = EvaluationModeEnum.Internal Then
            SetUseCumulativeResponses(False, args.UndoPack, False)
            SetUseSingleValueResponse(False, args.UndoPack, False)
        End If
    End Sub

    Private Sub me_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' Every name change is cancelled, even one to the same text. The fixed name is
        ' restored only through ResetStringID, as in Deserialize.
        args.CancelWithReason($"The {TypeName} name is fixed.  While some of its properties can be changed, its name cannot.", LogCategories.Error)
    End Sub

    Private Sub me_ChangingUnits(who As ResponseFunction, args As ModifyingValueEventArgs(Of String)) Handles Me.ChangingUnits
        ' Setting the current units again passes; only a different value is cancelled.
        If args.NewValue <> Units Then
            args.CancelWithReason($"The units of the {GetTypeAndIDString()} cannot be changed.", LogCategories.Error)
        End If
    End Sub

    ''' <summary>
    ''' Constructor to specify availability system of systems reliability measure elements.
    ''' </summary>
    ''' <param name="forFunc"> The function the reliability measure will correspond to </param>
    Public Sub New(ByVal forFunc As SOSFunction)
        MyBase.New(forFunc, NAME, "%", ImprovementType.Maximize, True, True, True, EvaluationModeEnum.Internal)
    End Sub

    ''' <summary>
    ''' Creates a reliability measure based on the given prototype.
    ''' </summary>
    ''' <param name="proto">The prototype for the new measure to have</param>
    ''' <param name="forFunc">The function the measure is for</param>
    Public Sub New(proto As SystemOfSystems.ReliabilityMeasurePrototype, forFunc As SOSFunction)
        ' Chaining first sets the fixed name, units, Internal mode and a default of Maximize,
        ' which the prototype's improvement type then overrides.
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
    Public Sub New(ByVal copy As AvailabilitySOSReliabilityMeasure, forFunc As SOSFunction, Optional copyUID As Boolean = True)
        ' copyUID defaults to True here, unlike the parentless copy constructor below.
        MyBase.New(copy, forFunc, copyUID)
    End Sub

    ''' <summary>
    ''' Copy constructor without specifying the parent.
    ''' </summary>
    ''' <param name="copy">The function to copy</param>
    ''' <param name="copyUID">Whether to copy the UID or make a new one</param>
    Public Sub New(ByVal copy As AvailabilitySOSReliabilityMeasure, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub

End Class
