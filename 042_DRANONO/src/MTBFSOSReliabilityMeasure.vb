Imports Common
Imports Common.Collections
Imports Common.Collections.Extensions
Imports Common.Entities
Imports Common.Entities.GUIDMapManagerExtensions
Imports Common.Events
Imports Common.Events.Extensions
Imports Common.Identified
Imports Common.Logging
Imports Common.Logging.Extensions
Imports Common.Serialization
Imports Common.Util
Imports Common.Util.Extensions
Imports TMO.SystemOfSystems
Imports TMO.UnivariateCurveExtensions

''' <summary>	Maintains Mean Time Between Failures (MTBF) response for system of system. </summary>
<TypeNameAttribute("mean time between failures (MTBF) system of systems reliability measure")>
Public Class MTBFSOSReliabilityMeasure
	Inherits SOSReliabilityMeasure

#Region "Properties"
	''' <summary>	The fixed units of the ReliabilityMeasure.  These will always be constant for all ReliabilityMeasures. </summary>
	Public Const UNITS_FIXED As String = "Hours"
	''' <summary>	Name of this type.  Name of this object when it is instantiated by the system. </summary>
	Public Const NAME As String = "Mean Time Between Failures (MTBF)"

	Public Overrides ReadOnly Property TypeName As String
		Get
			Return Util.UtilFuncs.GetTypeName(Of MTBFSOSReliabilityMeasure)(Me, "Name")
		End Get
	End Property
	Public Overrides ReadOnly Property PreferredFormat As String
		Get
			' For example, a value of 1234.5 with units Hours displays as "1,234.50 Hours".
			Return "#,##0.00 " & Units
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
	''' <summary>	Test a proposed improvement type for the measure. </summary>
	''' <param name="potential">	Modified value of the improvement type.  The event shall retain the value when it is finished listening to it. </param>
	''' <param name="errLog">   	(Optional) The error log to insert any generated log message into.  If null or omitted, then this function will not add any problem messages to any log. </param>
	''' <returns>	If errLog is not null and an error was found, then errLog will be supplied the error message/warning. </returns>
	''' <remarks>	This only needs to be implemented for measures/responses where an error is possible. </remarks>
	Public Overrides Function TestImprovementType(potential As ImprovementType, Optional errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		' Minimize only warns, since a higher MTBF is the usual goal. The value is not
		' rejected, and the base test still runs.
		If potential = ImprovementType.MINIMIZE Then _
				errLog.AddEntry(LogCategories.WARNING, "An improvement type of Minimize for " & GetTypeAndIDString() & " is generally not desirable.", Nothing)
		Return MyBase.TestImprovementType(potential, errLog)
	End Function

	''' <summary>
	''' Only period values are produced. The cumulative part is Nothing and the single value is
	''' 0, matching the flags Deserialize enforces.
	''' </summary>
	Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
		Dim periodResp As New DateRangeMap(Of Double)(mySOS.NumTimeIntervals, True)
		Dim singleVal As Double = 0
		Dim periodRanges As Collections.IReadOnlySortedIndexSet(Of DateRange) = mySOS.EnumerateTimeFrameRanges
		Dim resp As New Response(Nothing, periodResp, singleVal)

		If installResp AndAlso config IsNot Nothing Then config.Response(Me) = resp

		Return resp
	End Function
#End Region 'Method Group - Testing / validation

#Region "Method Group - General"
	''' <summary>	Create a deep clone of this MTBFSOSReliabilityMeasure. </summary>
	''' <param name="forFunc">	The parent function. </param>
	''' <returns>	A deep clone of this MTBFSOSReliabilityMeasure. </returns>
	Public Overrides Function Clone(forFunc As SOSFunction, Optional copyUID As Boolean = False) As SOSReliabilityMeasure
		Return New MTBFSOSReliabilityMeasure(Me, forFunc, copyUID)
	End Function
	Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
		Return New MTBFSOSReliabilityMeasure(Me, copyUID)
	End Function

	Public Overrides Function Equals(obj As Object) As Boolean
		If obj Is Me Then Return True
		Dim rhs As MTBFSOSReliabilityMeasure = TryCast(obj, MTBFSOSReliabilityMeasure)
		If rhs Is Nothing Then Return False

		Return Me = rhs
	End Function
	Public Overrides Function Equals(other As Entities.IEntity, idMap As Entities.GUIDMapManager) As Boolean
		If other Is Me Then Return True
		Dim rhs As MTBFSOSReliabilityMeasure = TryCast(other, MTBFSOSReliabilityMeasure)
		If rhs Is Nothing Then Return False

		Return MyBase.Equals(rhs, idMap)
	End Function
	Public Overrides Function NonGUIDEquals(other As Identified.IUniquelyIdentified) As Boolean
		If other Is Me Then Return True
		Dim rhs As MTBFSOSReliabilityMeasure = TryCast(other, MTBFSOSReliabilityMeasure)
		If rhs Is Nothing Then Return False
		Return MyBase.NonGUIDEquals(rhs)
	End Function

	Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
		errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

		' Units are fixed to UNITS_FIXED. A loaded file that differs is corrected with a
		' warning instead of failing. The same applies to the name and the three response
		' flags below.
		If Units <> UNITS_FIXED Then
			errLog.AddEntry(LogCategories.WARNING, "The loaded units for the " & TypeName & " was """ & Units & """.  The units are now required to be """ & UNITS_FIXED & """ and so have been reset.", Nothing)
			ResetUnits(UNITS_FIXED)
		End If
		If StringID <> NAME Then
			errLog.AddEntry(LogCategories.WARNING, "The loaded name for the " & TypeName & " was """ & StringID & """.  The name is now required to be """ & NAME & """ and so has been reset.", Nothing)
			ResetStringID(NAME)
		End If

		' After loading, cumulative and single value responses are always off and period
		' responses are always on.
		If UseCumulativeResponses Then
			errLog.AddEntry(LogCategories.WARNING, "The loaded flag for use of cumulative responses for the " & TypeName & " was true.  This flag is required to be false and so has been reset.", Nothing)
			ResetUseCumulativeResponses(False)
		End If

		If Not UsePeriodResponses Then
			errLog.AddEntry(LogCategories.WARNING, "The loaded flag for use of period responses for the " & TypeName & " was false.  This flag is required to be true and so has been reset.", Nothing)
			ResetUsePeriodResponses(True)
		End If

		If UseSingleValueResponse Then
			errLog.AddEntry(LogCategories.WARNING, "The loaded flag for use of the single value response for the " & TypeName & " was true.  This flag is required to be false and so has been reset.", Nothing)
			ResetUseSingleValueResponse(False)
		End If

		Return errLog
	End Function

#End Region 'Method Group - General

#Region "Method Group - Event Handlers"

	''' <summary>	Event handler. Called by mtbfMeasure for changing evaluation mode events. </summary>
	''' <param name="sender">  Source of the event. </param>
	''' <param name="args">	   Event information to send to registered event handlers. </param>
	Private Sub me_ChangingEvaluationMode(sender As ResponseFunction, args As Events.ModifyingValueEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangingEvaluationMode
		' This only warns. The removal happens in the ChangedEvaluationMode handler after the
		' change is accepted.
		If args.NewValue = EvaluationModeEnum.Internal AndAlso (UseCumulativeResponses OrElse UseSingleValueResponse) Then
			args.Log.AddEntry(LogCategories.WARNING, "Use of cumulative and single value responses is not supported for an internally evaluated MTBF reliability measure.  If you accept this change, cumulative and single value response data will be removed.", Nothing)
		End If
	End Sub
	''' <summary>	Event handler. Called by MTBFMeasure for changed evaluation mode events. </summary>
	''' <param name="sender">  Source of the event. </param>
	''' <param name="args">	   Event information to send to registered event handlers. </param>
	Private Sub me_ChangedEvaluationMode(sender As ResponseFunction, args As Events.ModifiedValueWithUndoEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangedEvaluationMode
		If args.NewValue = EvaluationModeEnum.Internal Then
			' Both flags are turned off through the mode change's undo pack, so undoing the
			' mode change restores them.
			SetUseCumulativeResponses(False, args.UndoPack, False)
			SetUseSingleValueResponse(False, args.UndoPack, False)
		End If
	End Sub

	''' <summary>	Event handler. Called by MTBFMeasure for changing string identifier events. </summary>
	''' <param name="who">	 Who. </param>
	''' <param name="args">	 Modifying value event information. </param>
	Private Sub me_ChangingStringID(who As Identified.IStringIdentified, args As Events.ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
		' Cancels every rename unconditionally, even to the current name.
		args.CancelWithReason("The " & TypeName & " name is fixed.  While some of its properties can be changed, its name cannot.", LogCategories.ERROR)
	End Sub

	''' <summary>	Event handler. Called by me for changing units events.  The units cannot be changed. </summary>
	''' <param name="who">	 Who. </param>
	''' <param name="args">	 Modifying value event information. </param>
	Private Sub me_ChangingUnits(who As ResponseFunction, args As Events.ModifyingValueEventArgs(Of String)) Handles Me.ChangingUnits
		' Setting the units to their current value passes. Any other value is cancelled.
		If args.NewValue <> Units Then
			args.CancelWithReason("The units of the " & GetTypeAndIDString() & " cannot be changed.", LogCategories.ERROR)
		End If
	End Sub

	''' <summary>	Event handler. Called by performanceData for changing limit objective events. </summary>
	''' <param name="who">	 Who. </param>
	''' <param name="args">	 Modifying dependent info value event information. </param>
	Private Sub me_ChangingLimObj(who As ResponseFunction, args As Events.ModifyingDependentValueEventArgs(Of DateRange, ResponseData)) Handles Me.ChangingPeriodResponseData, Me.ChangingCumulativeResponseData
		' Removing data (Nothing) and non-internal evaluation skip the range check.
		If args.NewValue Is Nothing OrElse EvaluationMode <> EvaluationModeEnum.Internal Then Return
		' Zero is accepted, and either field being negative cancels the change. For example,
		' limit 0 with objective 500 passes, while limit -1 is refused.
		If args.NewValue.Limit < 0 OrElse args.NewValue.Objective < 0 Then _
				args.CancelWithReason("Mean Time Between Failures (MTBF) limit and objective values must be greater than or equal to 0.", LogCategories.ERROR)
	End Sub

#End Region 'Method Group - Event Handlers

#End Region 'Methods

#Region "Construction"
	''' <summary>	Create a MTBF system of system reliability measure. </summary>
	'''
	''' <param name="forFunc">	 	The SOSFunction to which this measure is attached. </param>
	Public Sub New(forFunc As SOSFunction)
		' The name and units match NAME and UNITS_FIXED, which Deserialize enforces.
		MyBase.New(forFunc, "Mean Time Between Failures (MTBF)", "Hours", ImprovementType.MAXIMIZE, True, True, True)
	End Sub
	''' <summary> Create a reliability measure from the given function and prototype. </summary>
	''' <param name="proto">	The prototype. </param>
	''' <param name="forFunc">	The function. </param>
	Public Sub New(proto As SystemOfSystems.ReliabilityMeasurePrototype, ByVal forFunc As SOSFunction)
		Me.New(forFunc)

		' Only the improvement type comes from the prototype. The response flags stay as
		' constructed.
		ImprovementType = proto.ImprovementType
	End Sub

	''' <summary>	Copy constructor. </summary>
	''' <param name="copy">   	The ReliabilityMeasure to copy. </param>
	''' <param name="forFunc">	The SOSFunction parent function. </param>
	Public Sub New(copy As MTBFSOSReliabilityMeasure, forFunc As SOSFunction, Optional copyUID As Boolean = True)
		' Keeps the original UID by default when attaching to a new function.
		MyBase.New(copy, forFunc, copyUID)

	End Sub
	''' <summary>	Copy constructor. </summary>
	''' <param name="copy">	The ReliabilityMeasure being copied. </param>
	Public Sub New(copy As MTBFSOSReliabilityMeasure, Optional copyUID As Boolean = False)
		MyBase.New(copy, copyUID)
	End Sub
#End Region 'Construction

End Class
