Imports Common
Imports Common.Collections
Imports Common.Collections.Extensions
Imports Common.Entities
Imports Common.Events
Imports Common.Events.Extensions
Imports Common.Identified
Imports Common.Logging
Imports Common.Logging.Extensions
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.Extensions
Imports TMO.SystemOfSystems

''' <summary>	Maintains the value of a given MOP. </summary>
<TypeNameAttribute("MOP value echelon performance measure")>
Public Class MOPValueSOSPerformanceMeasure
	Inherits SOSPerformanceMeasure

	''' <summary>	Name of this type.  Name of this object when it is instantiated by the system. </summary>
	Public Const NAME As String = "MOP Value"

#Region "Properties"
	''' <summary>
	''' The type name comes from the shared helper for this class rather than from a literal
	''' held here.
	''' </summary>
	Public Overrides ReadOnly Property TypeName As String
		Get
			Return Util.UtilFuncs.GetTypeName(Of MOPValueSOSPerformanceMeasure)(Me, "Name")
		End Get
	End Property
	Public Overrides ReadOnly Property Baseline As Double
		Get
			' This measure always reports a baseline of 0.
			Return 0
		End Get
	End Property
#End Region 'Properties

#Region "Methods"

#Region "Method Group - Testing / validation"
	''' <summary>
	''' Checks the response settings, warning when an internally evaluated measure uses both single value and cumulative responses.
	''' </summary>
	''' <param name="errLog">	(Optional) The log to add messages to. </param>
	''' <returns>	The log. </returns>
	Public Overrides Function CheckHasResponses(Optional errLog As Log = Nothing) As Log
		' The AddEntry below relies on errLog being usable after this call, including when the
		' caller omitted it.
		ValidateLog(errLog)
		' The warning applies only under internal evaluation. There the single value is the
		' final accumulated value, so also using cumulative limits counts that value twice.
		' Other evaluation modes may use both.
		If EvaluationMode = EvaluationModeEnum.Internal AndAlso UseCumulativeResponses AndAlso UseSingleValueResponse Then
			errLog.AddEntry(LogCategories.WARNING, FirstCharUpper(GetTypeAndIDString) & " is set to use both single value and cumulative limits.  Since the single value of this performance measure type is the final accumulated value, the result will be ""double counting"" that final value and is generally a bad idea.", Nothing)
		End If

		' The base checks run after this warning, so the returned log holds both this entry
		' and any base entries.
		Return MyBase.CheckHasResponses(errLog)
	End Function

	''' <summary>
	''' Builds period and cumulative maps sized from the SOS interval count, with a single value
	''' of 0.
	''' </summary>
	Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
		Dim sos As SystemOfSystems = mySOS
		Dim periodResp As New DateRangeMap(Of Double)(sos.NumTimeIntervals, True)
		Dim cumResp As New DateRangeMap(Of Double)(sos.NumTimeIntervals, True)
		Dim periodRanges As Collections.IReadOnlySortedIndexSet(Of DateRange) = sos.EnumerateTimeframeRanges
		Dim singleVal As Double = 0
		Dim resp As New Response(cumResp, periodResp, singleVal)
		' The response is stored on the configuration only when installing is requested and a
		' configuration is given. Otherwise the caller just receives it.
		If installResp AndAlso config IsNot Nothing Then config.Response(Me) = resp

		Return resp
	End Function
#End Region 'Method Group - Testing / validation

#Region "Method Group - General"
	''' <summary>
	''' By default the clone gets a new identity unless copyUID is set.
	''' </summary>
	Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
		Return New MOPValueSOSPerformanceMeasure(Me, copyUID)
	End Function
	Public Overrides Function Clone(forModFunc As SOSFunction, Optional copyUID As Boolean = False) As SOSPerformanceMeasure
		Return New MOPValueSOSPerformanceMeasure(Me, forModFunc, copyUID)
	End Function

	''' <summary>	Tests this MOPValueSOSPerformanceMeasure for value equality with another object. </summary>
	''' <param name="obj">	Object. </param>
	''' <returns>	True if items are equal and 'obj' has the same type as this MOPValueSOSPerformanceMeasure; False otherwise. </returns>
	Public Overrides Function Equals(obj As Object) As Boolean
		If obj Is Me Then Return True
		' Only objects of this type, or types derived from it, reach the value comparison.
		' Anything else is unequal.
		Dim rhs As MOPValueSOSPerformanceMeasure = TryCast(obj, MOPValueSOSPerformanceMeasure)
		If rhs Is Nothing Then Return False

		' Value equality is delegated to the = operator defined on the class hierarchy.
		Return Me = rhs
	End Function
	Public Overrides Function Equals(other As Entities.IEntity, idMap As Entities.GUIDMapManager) As Boolean
		If other Is Me Then Return True
		' Same type gate as Equals(Object), applied before the base GUID-mapped comparison.
		Dim rhsResp As MOPValueSOSPerformanceMeasure = TryCast(other, MOPValueSOSPerformanceMeasure)
		If rhsResp Is Nothing Then Return False

		Return MyBase.Equals(rhsResp, idMap)
	End Function
	Public Overrides Function NonGUIDEquals(other As Identified.IUniquelyIdentified) As Boolean
		If other Is Me Then Return True
		Dim rhsResp As MOPValueSOSPerformanceMeasure = TryCast(other, MOPValueSOSPerformanceMeasure)
		If rhsResp Is Nothing Then Return False

		Return MyBase.NonGUIDEquals(rhsResp)
	End Function

	Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
		errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

		' The name is fixed. A loaded file with another name is corrected with a warning
		' instead of failing the load. ResetStringID is used because the ChangingStringID
		' handler cancels every rename.
		If StringID <> NAME Then
			errLog.AddEntry(LogCategories.WARNING, "The loaded name for the " & TypeName & " was """ & StringID & """.  The name is now required to be """ & NAME & """ and so has been reset.", Nothing)
			ResetStringID(NAME)
		End If

		Return errLog
	End Function


	''' <summary>	Install the default cumulative responses, or removes those responses. </summary>
	''' <param name="undos">  The undo pack. </param>
	Protected Overrides Sub InstallDefaultCumulativeResponseData(undos As IUndoPack)
		' When cumulative responses are switched off, any existing data is cleared through the
		' undo pack so the removal can be undone.
		If Not UseCumulativeResponses Then
			ClearCumulativeResponseData(undos)

		Else
			' The default applies over the whole date range of the time provider.
			CumulativeResponseData(myTimeProvider.DateRange, undos) = DefaultCumulativeResponseData
		End If
	End Sub

	''' <summary>	Install the default period responses, or removes those responses. </summary>
	''' <param name="undos">  The undo pack. </param>
	''' <remarks>	Override to also set values if this is a SOS time period based responses. The default implementation for a non-SOS object
	'''   will ignore the date range parameter.   </remarks>
	Protected Overrides Sub InstallDefaultPeriodResponseData(undos As IUndoPack)
		If Not UsePeriodResponses Then
			ClearPeriodResponseData(undos)

		Else
			PeriodResponseData(myTimeProvider.DateRange, undos) = DefaultPeriodResponseData
		End If
	End Sub

	''' <summary> Install the default single value responses, or removes those responses. </summary>
	''' <param name="undos">	The undo pack. </param>
	Protected Overrides Sub InstallDefaultSingleValueResponseData(undos As IUndoPack)
		If Not UseSingleValueResponse Then
			' Unlike the period and cumulative cases, clearing single value data takes no undo
			' pack.
			ClearSingleValueResponseData()
		Else
			SingleValueResponseData(undos) = DefaultSingleValueResponseData
		End If
	End Sub
#End Region 'Method Group - General

#Region "Method Group - Event Handlers"
	''' <summary>	Event handler. Called by me for changing string identifier events. </summary>
	''' <param name="who">	 Who. </param>
	''' <param name="args">	 Modifying value event information. </param>
	Private Sub me_ChangingStringID(who As Identified.IStringIdentified, args As Events.ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
		' Cancels every rename unconditionally, even to the current name.
		args.CancelWithReason("The " & TypeName & " name is fixed.  While some of its properties can be changed, its name cannot.", LogCategories.ERROR)
	End Sub

	''' <summary>	Event handler. Called by me for changing units events. </summary>
	''' <param name="who">	 Who. </param>
	''' <param name="args">	 Modifying value event information. </param>
	Private Shadows Sub me_ChangingUnits(who As ResponseFunction, args As Events.ModifyingValueEventArgs(Of String)) Handles Me.ChangingUnits
	End Sub

	''' <summary>	Event handler. Called by me for changing evaluation mode events. </summary>
	''' <param name="sender">  Source of the event which invoked this handler. </param>
	''' <param name="args">	   Event information to send to registered event handlers. </param>
	Private Sub me_ChangingEvaluationMode(sender As ResponseFunction, args As Events.ModifyingValueEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangingEvaluationMode
		' This only warns before the change. The single value response is actually removed in
		' the ChangedEvaluationMode handler once the change has gone through.
		If args.NewValue = EvaluationModeEnum.Internal AndAlso UseSingleValueResponse AndAlso UseCumulativeResponses Then
			args.Log.AddEntry(LogCategories.WARNING, "Since single value and cumulative responses cannot be used at the same time on an internally evaluated MOP performance measure, making this change will result in removal of the single value response information.", Nothing)
		End If
	End Sub
	''' <summary>	Event handler. Called by me for changed evaluation mode events. </summary>
	''' <param name="sender">  Source of the event which invoked this handler. </param>
	''' <param name="args">	   Event information to send to registered event handlers. </param>
	Private Sub me_ChangedEvaluationMode(sender As ResponseFunction, args As Events.ModifiedValueWithUndoEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangedEvaluationMode
		If args.NewValue = EvaluationModeEnum.Internal AndAlso UseSingleValueResponse AndAlso UseCumulativeResponses Then
			' Keeps cumulative responses and drops the single value response, recording this
			' in the same undo pack as the mode change.
			UseSingleValueResponse(args.UndoPack) = False
		End If
	End Sub

	''' <summary>	Event handler. Called by me for changing use cumulative responses events. </summary>
	''' <param name="sender">  Source of the event which invoked this handler. </param>
	''' <param name="args">	   Event information to send to registered event handlers. </param>
	Private Sub me_ChangingUseCumulativeResponses(sender As ResponseFunction, args As Events.ModifyingValueEventArgs(Of Boolean)) Handles Me.ChangingUseCumulativeResponses
		' Vetoes enabling cumulative responses while the single value response is on under
		' internal evaluation. This, with the handler below, keeps the two from coexisting in
		' that mode.
		If args.NewValue AndAlso UseSingleValueResponse AndAlso EvaluationMode = EvaluationModeEnum.Internal Then
			args.CancelWithReason(FirstCharUpper(GetTypeAndIDString) & " is set to use single value limits and therefore cannot be set to use cumulative also since the single value of a constraint is the final accumulated value when evaluated internally.  The result would be ""double counting"" that final value thus placing an undo emphasis on it in any optimization.  If you want to use cumulative responses, first disable the single value response.  Note that this restriction does not hold for non-internally evaluated responses.", LogCategories.ERROR)
		End If
	End Sub

	''' <summary>	Event handler. Called by me for changing use single value response events. </summary>
	''' <param name="sender">  Source of the event which invoked this handler. </param>
	''' <param name="args">	   Event information to send to registered event handlers. </param>
	Private Sub me_ChangingUseSingleValueResponse(sender As ResponseFunction, args As Events.ModifyingValueEventArgs(Of Boolean)) Handles Me.ChangingUseSingleValueResponse
		' Mirror of the cumulative check: the single value response cannot be enabled while
		' cumulative responses are on under internal evaluation.
		If args.NewValue AndAlso UseCumulativeResponses AndAlso EvaluationMode = EvaluationModeEnum.Internal Then
			args.CancelWithReason(FirstCharUpper(GetTypeAndIDString) & " is set to use cumulative value limits and therefore cannot be set to use single value also since the single value of a constraint is the final accumulated value when evaluated internally.  The result would be ""double counting"" that final value thus placing an undo emphasis on it in any optimization.  If you want to use the single value response, first disable the cumulative value responses.  Note that this restriction does not hold for non-internally evaluated responses.", LogCategories.ERROR)
		End If
	End Sub
#End Region 'Method Group - Event Handlers

#End Region 'Methods

#Region "Construction"
	''' <summary>	Create a generic function measure. </summary>
	''' <param name="forFunc">	   The parent Function. </param>
	Public Sub New(forFunc As SOSFunction)
		' The literal name equals NAME, which Deserialize enforces and ChangingStringID keeps
		' fixed.
		MyBase.New(forFunc, "MOP Value", "", ImprovementType.MAXIMIZE, True, False, True, EvaluationModeEnum.Internal)
	End Sub
	''' <summary> Create a performance measure from the given function and prototype. </summary>
	''' <param name="proto">	The prototype. </param>
	''' <param name="forFunc">	The function. </param>
	Public Sub New(proto As SystemOfSystems.PerformanceMeasurePrototype, ByVal forFunc As SOSFunction)
		Me.New(forFunc)

		' These assignments pass through the change handlers above. Under internal evaluation,
		' a prototype asking for both cumulative and single value responses cannot get both.
		ImprovementType = proto.ImprovementType
		UseCumulativeResponses = proto.UseCumulativeResponses
		UsePeriodResponses = proto.UsePeriodResponses
		UseSingleValueResponse = proto.UseSingleValueResponse
	End Sub
	''' <summary>	Copy constructor. </summary>
	''' <param name="copy">   	The performance measure to copy. </param>
	''' <param name="forFunc">  The Function that will own this copy. </param>
	Public Sub New(copy As MOPValueSOSPerformanceMeasure, forFunc As SOSFunction, Optional copyUID As Boolean = True)
		' Unlike the single-argument copy constructor, this one keeps the original UID by
		' default.
		MyBase.New(copy, forFunc, copyUID)
	End Sub
	''' <summary>	Copy constructor. </summary>
	''' <param name="copy">   The performance measure to copy. </param>
	Public Sub New(copy As MOPValueSOSPerformanceMeasure, Optional copyUID As Boolean = False)
		MyBase.New(copy, copyUID)
	End Sub

#End Region 'Construction

End Class
