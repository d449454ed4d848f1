' Defines a fixed-name model performance measure whose Evaluate builds a response of period and
' cumulative maps sized to the model's time intervals, with a single value of zero, and can store
' it in the model upgrade configuration. For internally evaluated measures the class keeps
' cumulative and single value responses from both being on. The Changing handlers cancel an
' attempt to turn either one on while the other is on. A switch to internal mode warns first and
' then turns the single value response off through the same undo pack. CheckHasResponses warns if
' the combination still exists. The name is pinned to NAME by cancelling renames and by resetting
' it after loading.
Imports Common
Imports Common.Logging

''' <summary>
''' The MOPValueModelPerformanceMeasure directly follows the value of the model 
''' performance objective with no undo downgrade when adjusting the views.  This 
''' allows greater comparison as the MOP values are generally less subject to 
''' balancing at the model level although still subject to aggregate being throughput
''' ratios, averages, or other sensitive measures.
''' </summary>
''' <remarks></remarks>
<Util.TypeName("MOP value model performance measure")>
Public Class MOPValueModelPerformanceMeasure
  Inherits ModelPerformanceMeasure

#Region "Properties"
  ''' <summary>
  ''' Fixed name for every instance; the creating constructor passes it to the base, and Deserialize
  ''' restores it when a loaded name differs.
  ''' </summary>
  Public Const NAME As String = "MOP Value"
  ''' <summary>
  ''' Returns the name of this type of object
  ''' </summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Util.UtilFuncs.GetTypeName(Of MOPValueModelPerformanceMeasure)(Me, "Name")
    End Get
  End Property


#End Region 'Properties

#Region "Verification"
  ''' <summary>
  ''' Baseline is a constant zero for this measure type, whatever the model or configuration.
  ''' </summary>
  Public Overrides ReadOnly Property Baseline As Double
    Get
      Return 0.0#
    End Get
  End Property

  ''' <summary>
  ''' The internal-mode dual-limit check runs before the base checks, so its warning comes ahead of
  ''' anything the base adds to the same log. It only warns and changes no flags, catching the
  ''' combination if it exists despite the handlers below.
  ''' </summary>
  Public Overrides Function CheckHasResponses(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    '' Cumulative and single value responses cannot be used together on an INTERNALLY evaluated response at the same time.
    If (Me.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal AndAlso Me.UseCumulativeResponses AndAlso Me.UseSingleValueResponse) Then
      errLog.AddEntry(LogCategories.Warning, Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()) + " is set to use both single value and cumulative limits.  Since the single " + _
                      "value of this performance measure type is the final accumulated value, the result will be ""double counting"" that final value and is generally a bad " + _
                      "idea.", Nothing)
    End If
    Return MyBase.CheckHasResponses(errLog)
  End Function

  ''' <summary>
  ''' Builds a new response on each call: two DateRangeMaps sized to the model's current
  ''' NumTimeIntervals, one cumulative and one per period, plus a single value of 0. When
  ''' installResp is true and modConfig is not Nothing, the response is also stored in modConfig
  ''' under this measure, replacing any earlier entry; either way the same object is returned.
  ''' </summary>
  Public Overrides Function Evaluate(modConfig As ModelUpgradeConfiguration, Optional installResp As Boolean = True) As Response
    '' Make the ranges!
    Dim numRanges = Me.myModel.NumTimeIntervals
    Dim rangeVals = New DateRangeMap(Of Double)(numRanges, True)
    Dim rangeCums = New DateRangeMap(Of Double)(numRanges, True)
    Dim dateRanges = Me.myModel.EnumerateTimeframeRanges()
    Dim singVal = 0.0#
    ' Response takes the cumulative map first, then the period map, then the single value.
    Dim resp = New Response(rangeCums, rangeVals, singVal)
    '' Install the responses (if desired)
    If (installResp AndAlso modConfig IsNot Nothing) Then modConfig.Response(Me) = resp

    '' Return the response
    Return resp

  End Function ' Evaluate
#End Region 'Verification

#Region "Cloning"
  ''' <summary>
  ''' The copy keeps the original's owning ModelFunction; copyUID defaults to False on this
  ''' overload.
  ''' </summary>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity
    Return New MOPValueModelPerformanceMeasure(Me, copyUID)
  End Function

  ''' <summary>
  ''' Attaches the copy to forModFunc, and through it to that function's model and SOS; copyUID is
  ''' passed on as given.
  ''' </summary>
  Public Overrides Function Clone(ByVal forModFunc As ModelFunction, Optional ByVal copyUID As Boolean = False) As ModelPerformanceMeasure
    Return New MOPValueModelPerformanceMeasure(Me, forModFunc, copyUID)
  End Function

#End Region 'Cloning

#Region "Identity"
  ''' <summary>
  ''' Anything that is not a MOPValueModelPerformanceMeasure is unequal, even with matching base
  ''' data; matching pairs are then compared with the = operator resolved for these operands.
  ''' </summary>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim casted = TryCast(obj, MOPValueModelPerformanceMeasure)
    If casted Is Nothing Then Return False
    Return Me = casted
  End Function

  ''' <summary>
  ''' Same type gate as above, then the base comparison with idMap decides.
  ''' </summary>
  Public Overrides Function Equals(other As Entities.IEntity, idMap As Entities.GUIDMapManager) As Boolean
    If other Is Me Then Return True
    Dim casted = TryCast(other, MOPValueModelPerformanceMeasure)
    If casted Is Nothing Then Return False
    Return MyBase.Equals(other, idMap)
  End Function

  Public Overrides Function NonGUIDEquals(other As Identified.IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    Dim casted = TryCast(other, MOPValueModelPerformanceMeasure)
    If casted Is Nothing Then Return False
    Return MyBase.NonGUIDEquals(other)
  End Function
#End Region 'Identity

#Region "Serialization"
  ''' <summary>
  ''' Base loading runs first, so StringID holds the archived name when it is checked. Any other
  ''' name is logged as a warning and replaced with NAME, which keeps loaded objects in line with
  ''' the rename handler below that cancels ordinary renames.
  ''' </summary>
  Public Overrides Function Deserialize(typeTag As Object, from As Serialization.IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    If Me.StringID <> NAME Then
      errLog.AddEntry(LogCategories.Warning, "The loaded name for the " + Me.TypeName + " was """ + Me.StringID + """.  The name is now required to be """ + NAME +
                      """ and so has been reset.", Nothing)
      Me.ResetStringID(NAME)
    End If
    Return errLog
  End Function

#End Region 'Serialization

#Region "Overrides"
  ''' <summary>
  ''' Installs default cumulative responses.  For this performance measure measures, the actual value is the cumulative so the cumulative is just 
  ''' set to the actual values for the entire time frame.
  ''' </summary>
  ''' <param name="undos"></param>
  ''' <remarks></remarks>
  Protected Overrides Sub InstallDefaultCumulativeResponseData(ByVal undos As Undoing.IUndoPack)
    ' With cumulative responses disabled, the stored cumulative data is cleared rather than kept.
    ' Otherwise the default is set across the whole time provider range, replacing any per-range
    ' values, and the change is recorded in undos.
    If Not Me.UseCumulativeResponses Then
      Me.ClearCumulativeResponseData(undos)
    Else
      Me.CumulativeResponseData(Me.myTimeProvider.DateRange, undos) = Me.DefaultCumulativeResponseData
    End If
  End Sub

  ''' <summary>
  ''' Installs default period responses for the entire time frame.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Overrides Sub InstallDefaultPeriodResponseData(ByVal undos As Undoing.IUndoPack)
    ' Same pattern as the cumulative case, applied to period responses over the full time provider
    ' range.
    If Not Me.UsePeriodResponses Then
      Me.ClearPeriodResponseData(undos)
    Else
      Me.PeriodResponseData(Me.myTimeProvider.DateRange, undos) = Me.DefaultPeriodResponseData
    End If
  End Sub

  ''' <summary>
  ''' Clearing the single value takes no undo pack, unlike the set branch here and the cumulative
  ''' and period variants above.
  ''' </summary>
  Protected Overrides Sub InstallDefaultSingleValueResponseData(ByVal undos As Undoing.IUndoPack)
    If Not Me.UseSingleValueResponse Then
      Me.ClearSingleValueResponseData()
    Else
      Me.SingleValueResponseData(undos) = Me.DefaultSingleValueResponseData
    End If
  End Sub

#End Region 'Overrides

#Region "Handlers"
  ''' <summary>
  ''' Cancels every rename with an error, whatever the new name; Deserialize uses ResetStringID to
  ''' restore NAME.
  ''' </summary>
  Private Sub me_ChangingStringID(ByVal who As Identified.IStringIdentified, ByVal args As Events.ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
    args.CancelWithReason("The " + Me.TypeName + " name is fixed.  While some of its properties can be changed, its name cannot.", LogCategories.Error)
  End Sub

  Private Sub me_ChangingUnits(who As ResponseFunction, args As Events.ModifyingValueEventArgs(Of String)) Handles Me.ChangingUnits
    ''Allow a change to any units
  End Sub

  ''' <summary>
  ''' Only warns; the removal it announces happens in me_ChangedEvaluationMode once the mode has
  ''' changed.
  ''' </summary>
  Private Sub me_ChangingEvaluationMode(sender As ResponseFunction, args As Events.ModifyingValueEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangingEvaluationMode
    If (args.NewValue = ResponseFunction.EvaluationModeEnum.Internal AndAlso Me.UseSingleValueResponse AndAlso Me.UseCumulativeResponses) Then
      args.Log.AddEntry(LogCategories.Warning, "Since single value and cumulative responses cannot be used at the same time on an internally evaluated MOP performance measure, " +
                        "making this change will result in removal of the single value response information.", Nothing)
    End If
  End Sub

  ''' <summary>
  ''' After a switch to internal mode with both flags on, this turns the single value response off
  ''' and records it in args.UndoPack alongside the mode change. Example: mode External with
  ''' cumulative and single value both True; setting Internal leaves cumulative True and single
  ''' value False.
  ''' </summary>
  Private Sub me_ChangedEvaluationMode(sender As ResponseFunction, args As Events.ModifiedValueWithUndoEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangedEvaluationMode
    If (args.NewValue = ResponseFunction.EvaluationModeEnum.Internal AndAlso Me.UseSingleValueResponse AndAlso Me.UseCumulativeResponses) Then
      Me.UseSingleValueResponse(args.UndoPack) = False
    End If
  End Sub


  ''' <summary>
  ''' Blocks turning cumulative responses on while the single value is on in internal mode. Turning
  ''' it off, or any change in other modes, passes. With the next handler, this keeps the two from
  ''' both being on in internal mode.
  ''' </summary>
  Private Sub me_ChangingUseCumulativeResponses(sender As ResponseFunction, args As Events.ModifyingValueEventArgs(Of Boolean)) Handles Me.ChangingUseCumulativeResponses
    If (args.NewValue AndAlso Me.UseSingleValueResponse AndAlso Me.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal) Then
      args.CancelWithReason(Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()) + " is set to use single value limits and therefore cannot be set to use cumulative also since the " _
                          + "single value of a constraint is the final accumulated value when evaluated internally.  The result would be ""double counting"" that final value thus " _
                          + "placing an undo emphasis on it in any optimization.  If you want to use cumulative responses, first disable the single value response.  Note that " _
                          + "this restriction does not hold for non-internally evaluated responses.", LogCategories.Error)
    End If
  End Sub

  ''' <summary>
  ''' Mirror of the check above, here for turning the single value response on while cumulative
  ''' responses are on.
  ''' </summary>
  Private Sub me_ChangingUseSingleValueResponse(sender As ResponseFunction, args As Events.ModifyingValueEventArgs(Of Boolean)) Handles Me.ChangingUseSingleValueResponse
    If (args.NewValue AndAlso Me.UseCumulativeResponses AndAlso Me.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal) Then
      args.CancelWithReason(Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()) + " is set to use cumulative value limits and therefore cannot be set to use single value also since " _
                          + "the single value of a constraint is the final accumulated value when evaluated internally.  The result would be ""double counting"" that final value " _
                          + "thus placing an undo emphasis on it in any optimization.  If you want to use the single value response, first disable the cumulative value responses." _
                          + "  Note that this restriction does not hold for non-internally evaluated responses.", LogCategories.Error)
    End If
  End Sub
#End Region 'Handlers

#Region "Construction"
  Public Sub New(ByVal forFunc As ModelFunction)
    ' Starts with ImprovementType.MAXIMIZE, period on, cumulative off, single value on, and internal
    ' evaluation. This is an allowed combination for internal mode, since cumulative and single
    ' value are not both on.
    MyBase.New(forFunc, NAME, "", ImprovementType.MAXIMIZE, True, False, True, ResponseFunction.EvaluationModeEnum.Internal)

  End Sub

  ''' <summary>
  ''' copyUID defaults to True here, unlike the other copy constructor; the base sets the function,
  ''' model and SOS from forFunc.
  ''' </summary>
  Public Sub New(ByVal copy As MOPValueModelPerformanceMeasure, ByVal forFunc As ModelFunction, Optional copyUID As Boolean = True)
    MyBase.New(copy, forFunc, copyUID)

  End Sub

  ''' <summary>
  ''' Keeps the original's owning function through the base copy constructor.
  ''' </summary>
  Public Sub New(ByVal copy As MOPValueModelPerformanceMeasure, Optional ByVal copyUID As Boolean = False)
    MyBase.new(copy, copyUID)

  End Sub
#End Region 'Construction

End Class 'MOPValueModelPerformanceMeasure
