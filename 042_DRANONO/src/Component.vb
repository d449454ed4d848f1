Imports System.Reflection
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Time
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' This is the abstract base for equation terms. Failure rate and downtime change only through
''' undoable, event-driven setters, whose Changing handlers validate the new values.
''' </summary>
Public MustInherit Class Component
	Inherits Common.Entities.Entity
	Implements IEquationTerm

#Region "Class-wide Constants"

	''' <summary>
	''' Each value is a key into LOGENTMGR and needs a prototype made in the shared constructor.
	''' </summary>
	Private Enum ERRS

		''' <summary>ID of the message to report when a failure rate value is less than 0.</summary>
		FR_LT_0

		''' <summary>ID of the message to report when a failure rate value is equal to 0.</summary>
		FR_EQ_0

		''' <summary>ID of the message to report when a downtime value is less than 0.</summary>
		DT_LT_0

		''' <summary>ID of the message to report when a downtime has un-allowed units.</summary>
		BAD_DT_UNITS

		''' <summary>ID of the message to report when a downtime value is equal to 0.</summary>
		DT_EQ_0
	End Enum

	''' <summary>A listing of the units that can be used to characterize downtimes.  This is a read-only list.</summary>
	Public Shared ReadOnly ALLOWED_DOWNTIME_UNITS As IReadOnlyList(Of TimeAccumulation.Units)

#End Region ' Class-wide Constants

#Region "Class-wide Fields"

	''' <summary>Reference to the <see cref="PropertyInfo"/> for property <see cref="FailureRate"/> for use in
	''' lambda functions needing to register it.</summary>
	Private Shared ReadOnly FAIL_RATE_PROP As PropertyInfo

	''' <summary>Reference to the <see cref="PropertyInfo"/> for property <see cref="Downtime"/> for use in
	''' lambda functions needing to register it.</summary>
	Private Shared ReadOnly DOWNTIME_PROP As PropertyInfo


	''' <summary>Manages log entries for this class.</summary>
	Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer)


#End Region ' Class-wide Fields

#Region "Fields"

	''' <summary>
	''' The downtime of the item, held in its own primary units.
	''' </summary>
	Private _downtime As TimeAccumulation

	''' <summary>The failure rate of the item.</summary>
	Private _failRate As FailureRate


#End Region ' Fields

#Region "EventsAndHandlers"

	''' <summary>Raised when the value of <see cref="FailureRate"/> is about to change to a 
	''' a different value.</summary>
	Public Event ChangingFailureRate As Common.Events.UtilFuncs.EventHandler(Of Component, ModifyingValueEventArgs(Of FailureRate))

	''' <summary>Raised immediately before the value of <see cref="FailureRate"/> is about to be verified
	''' for permissible values.  Changing property values in handlers therefore simply become part of changes being made.</summary>
	Public Event AfterChangingFailureRate As Common.Events.UtilFuncs.EventHandler(Of Component, ModifyingValueEventArgs(Of FailureRate))

	''' <summary>Raised after <see cref="FailureRate"/> has changed to a different value.</summary>
	Public Event ChangedFailureRate As Common.Events.UtilFuncs.EventHandler(Of Component, ModifiedValueWithUndoEventArgs(Of FailureRate))

	''' <summary>Raised when an attempt is made to modify the value for <see cref="FailureRate"/> but is canceled.</summary>
	Public Event ChangeFailureRateCanceled As Common.Events.UtilFuncs.EventHandler(Of Component, ModifyValueCanceledEventArgs(Of FailureRate))


	''' <summary>Raised when the value of <see cref="Downtime"/> is about to change to a 
	''' a different value.</summary>
	Public Event ChangingDowntime As Common.Events.UtilFuncs.EventHandler(Of Component, ModifyingValueEventArgs(Of TimeAccumulation))

	''' <summary>Raised immediately before the value of <see cref="Downtime"/> is about to be verified
	''' for permissible values.  Changing property values in handlers therefore simply become part of changes being made.</summary>
	Public Event AfterChangingDowntime As Common.Events.UtilFuncs.EventHandler(Of Component, ModifyingValueEventArgs(Of TimeAccumulation))

	''' <summary>Raised after <see cref="Downtime"/> has changed to a different value.</summary>
	Public Event ChangedDowntime As Common.Events.UtilFuncs.EventHandler(Of Component, ModifiedValueWithUndoEventArgs(Of TimeAccumulation))

	''' <summary>Raised when an attempt is made to modify the value for <see cref="Downtime"/> but is canceled.</summary>
	Public Event ChangeDowntimeCanceled As Common.Events.UtilFuncs.EventHandler(Of Component, ModifyValueCanceledEventArgs(Of TimeAccumulation))

#End Region ' EventsAndHandlers

#Region "Construction And Destruction"


	''' <summary>Protected constructor for a new <see cref="Component"/>.</summary>
	''' <param name="owner">The <see cref="system model"/> that owns this structure.</param>
	Protected Sub New(owner As IEntity)
		Me.New(owner, String.Empty)
	End Sub

	''' <summary>Protected constructor for a new <see cref="Component"/>.</summary>
	''' <param name="owner">The <see cref="system model"/> that owns this structure.</param>
	''' <param name="name">The name of this structure.</param>
	Protected Sub New(owner As IEntity, name As String)
		' New components start with a downtime of 0 hours and a rate of 0 per year. Both values
		' produce the zero-value warnings until they are set.
		MyBase.New(name, True, True)
		Me.myOwner = owner
		Me._downtime = New TimeAccumulation(0, TimeAccumulation.Units.HOURS)
		Me._failRate = New FailureRate(0, FailureRate.UnitsEnum.FailuresPerYear)
	End Sub

	''' <summary>Protected constructor for a new <see cref="Component"/>.</summary>
	''' <param name="owner">The <see cref="IEquationComponent"/> that owns this structure.</param>
	''' <param name="name">The name of this structure.</param>
	''' <param name="downtime">The downtime to start with.</param>
	''' <param name="failRate">The failure rate to start with.</param>
	Protected Sub New(owner As IEntity, name As String, downtime As TimeAccumulation, failRate As FailureRate)
		MyBase.New(name, True, True)
		Me.myOwner = owner
		Me._downtime = downtime
		Me._failRate = failRate
	End Sub

	''' <summary>Protected copy constructor for a new <see cref="Component"/>.</summary>
	''' <param name="copy">The original item to be copied.</param>
	''' <param name="forOwner">The owner of the new component.</param>
	''' <param name="copyUID">true to copy <paramref name="copy"/>'s GUID value
	''' to this one, false to leave this objects GUID in its default, unique state.</param>
	Protected Sub New(copy As Component, forOwner As IEntity, Optional copyUID As Boolean = True)
		' The values are copied from the original, while the owner is whatever the caller passes.
		' Here copyUID defaults to True, but in the overload without an owner it defaults to
		' False.
		MyBase.New(copy, copyUID)
		Me.myOwner = forOwner
		Me._downtime = copy._downtime
		Me._failRate = copy._failRate
	End Sub


	''' <summary>Protected copy constructor for a new <see cref="Component"/>.</summary>
	''' <param name="copy">The original item to be copied.</param>
	''' <param name="copyUID">true to copy <paramref name="copy"/>'s GUID value
	''' to this one, false to leave this objects GUID in its default, unique state.</param>
	Protected Sub New(copy As Component, Optional copyUID As Boolean = False)
		' The copy keeps the original's owner.
		Me.New(copy, copy.myOwner, copyUID)
	End Sub


	''' <summary>Handles message logging when things change.</summary>
	''' <param name="who">The who raising message.</param>
	''' <param name="args">The <see cref="ModifyingValueEventArgs(Of FailureRate)"/> instance containing the event data.</param>
	Private Sub me_ChangingFailureRate(who As Component, args As ModifyingValueEventArgs(Of FailureRate)) _
			Handles Me.ChangingFailureRate

		' This runs on every attempted FailureRate change, through any setter, so validation lives
		' in one place. A negative rate logs an ERR entry and zero logs a WRN entry;
		' CancelIfErrors decides from that log whether to cancel.
		args.CancelIfErrors(Me.TestFailureRate(args.NewValue))

	End Sub
	''' <summary>Handles message logging when things change.</summary>
	''' <param name="who">The who raising message.</param>
	''' <param name="args">The <see cref="ModifyingValueEventArgs(Of TimeAccumulation)"/> instance containing the event data.</param>
	Private Sub me_ChangingDowntime(who As Component, args As ModifyingValueEventArgs(Of TimeAccumulation)) _
			Handles Me.ChangingDowntime

		' Only the downtime value is tested when it changes. Disallowed units are not refused
		' here; they are reported only by CheckDowntimeUnits, for example through VerifyUsability.
		args.CancelIfErrors(Me.TestDowntime(args.NewValue))

	End Sub


#End Region ' Construction And Destruction

#Region "Methods"

	''' <summary>Creates a string for the units in the allowable downtime units list.</summary>
	''' <returns>A string for the units in the allowable downtime units list.</returns>
	Private Shared Function GetDowntimeUnitList() As String

		' An empty list gives an empty string, so the indexing below never sees an empty list.
		If (ALLOWED_DOWNTIME_UNITS.Count = 0) Then Return String.Empty

		Dim result As String = ALLOWED_DOWNTIME_UNITS(0).ToString()
		For i As Integer = 1 To ALLOWED_DOWNTIME_UNITS.Count - 2
			result = result & ", " & ALLOWED_DOWNTIME_UNITS(i).ToString()
		Next
		' This joins the list as "a, b and c". With the six allowed units it yields "SECONDS,
		' MINUTES, HOURS, DAYS, WEEKS and MONTHS". With two units the loop does not run, giving "a
		' and b"; with one unit only that unit is returned.
		If (ALLOWED_DOWNTIME_UNITS.Count > 1) Then _
			result = result & " and " & ALLOWED_DOWNTIME_UNITS(ALLOWED_DOWNTIME_UNITS.Count - 1).ToString()

		Return result

	End Function


	''' <summary>Gets or sets the failure rate of the item.</summary>
	<EventAffiliatedValue()>
	Public Property FailureRate As FailureRate
		Get
			Return Me._failRate
		End Get
		Set(value As FailureRate)

			' no change is a no-op
			If (value.Equals(Me._failRate)) Then Return

			' The undo text is built from the values before the change and reads myOwner.StringID,
			' so an owner must be set; after Detach this line throws.
			Dim undo As New UndoPack("Change of failure rate for " & Me.GetTypeAndIDString() & " of """ & Me.myOwner.StringID & """ from " & Me._failRate.ToString() & " to " & value.ToString() & ".")
			Me.FailureRate(undo) = value

		End Set
	End Property

	''' <summary>Sets the failure rate of the item, recording the change in <paramref name="undos"/>.</summary>
	Public WriteOnly Property FailureRate(undos As IUndoPack) As FailureRate
		Set(value As FailureRate)

			' This overload can be called directly with a caller's undo pack, so it repeats the
			' no-op check itself.
			If (value.Equals(Me._failRate)) Then Return

			' The event arguments are the hidden backing fields of the events declared above. The
			' Handles clauses attach this class's own validating handlers to the Changing events.
			Me.UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(Me.FailureRate), _failRate, value,
				Me.ChangingFailureRateEvent, Me.AfterChangingFailureRateEvent, Me.ChangedFailureRateEvent,
				Me.ChangeFailureRateCanceledEvent, AddressOf Me.RaisePropertyChanged, FAIL_RATE_PROP,
				"Failure rate change", String.Empty, undos, Nothing, True)

		End Set
	End Property


	''' <summary>Checks <see cref="FailureRate"/> and returns any errors in errLog.</summary>
	''' <param name="errLog">The error log to put errors into.  If null, one will be created.</param>
	''' <returns><paramref name="errLog"/> or the created error log if any
	''' errors occur, null otherwise.</returns>
	Public Overridable Function CheckFailureRate(Optional errLog As Log = Nothing) As Log

		Return Me.TestFailureRate(Me.FailureRate, errLog)

	End Function

	''' <summary>Tests a potential new value for <see cref="FailureRate"/>.</summary>
	''' <param name="potential">The potential new value.</param>
	''' <param name="errLog">The error log to put errors, if any occur.  On input, if left null then one is created on output
	''' only if errors occur.  If provided the caller is responsible for using the log.</param>
	''' <returns><paramref name="errLog"/> or the created error log if any
	''' errors occur, null otherwise.</returns>
	Public Overridable Function TestFailureRate(potential As FailureRate, Optional errLog As Log = Nothing) As Log

		ValidateLog(errLog)

		' failure rate validation 
		If (potential.Rate < 0.0) Then
			' The two checks are independent and at most one fires: below 0 is an ERR, exactly 0
			' is a WRN.
			LOGENTMGR.AddEntryIf(ERRS.FR_LT_0, errLog, Me, TMODriver.LogEntryRegistry, Me.GetTypeAndIDString)
		End If
		If (potential.Rate = 0.0) Then
			' FirstCharUpper is used because {0} opens the WRN message. In the ERR message above,
			' {0} falls mid-sentence and is left as is.
			LOGENTMGR.AddEntryIf(ERRS.FR_EQ_0, errLog, Me, TMODriver.LogEntryRegistry, Me.GetTypeAndIDString.FirstCharUpper)
		End If

		' all done with validation
		Return errLog

	End Function


	''' <summary>
	''' Gets or sets the rate value of the failure rate for the item, keeping its units.
	''' </summary>
	Public Property FailureRateRateOnly As Double
		Get
			Return Me._failRate.Rate
		End Get
		Set(value As Double)

			' no change is a no-op
			If (Me._failRate.Rate = value) Then Return

			' undo message will be for copy of current failure rate but with different rate value
			Dim undo As New UndoPack("Change of failure rate for " & Me.GetTypeAndIDString() & " of """ & Me.myOwner.StringID & """ from " & Me._failRate.ToString("0.00000###") & " to " & value & " " & FailureRateUnits.GetEnumDisplayValue("Name") & ".")
			Me.FailureRateRateOnly(undo) = value

		End Set
	End Property

	''' <summary>
	''' Sets the rate value of the failure rate for the item, recording the change in <paramref name="undos"/>.
	''' </summary>
	Public WriteOnly Property FailureRateRateOnly(undos As IUndoPack) As Double

		Set(value As Double)

			' no change is a no-op
			Dim original = Me.FailureRate
			' The undo-recording FailureRate setter does its own no-op check and may be cancelled
			' by a Changing handler. Comparing with the original afterwards makes sure
			' FailureRateRateOnly is announced only when the stored value really changed.
			Me.FailureRate(undos) = New FailureRate(value, Me.FailureRateUnits)
			' This is true both when the rate was the same and when the change was cancelled.
			If (Me.FailureRate.Equals(original)) Then Return
			Me.RaisePropertyChanged(NameOf(Me.FailureRateRateOnly))

		End Set
	End Property

	''' <summary>
	''' Gets or sets the units of the failure rate for the item, keeping its rate value.
	''' </summary>
	Public Property FailureRateUnits As FailureRate.UnitsEnum
		Get
			Return Me._failRate.Units
		End Get
		Set(newUnits As FailureRate.UnitsEnum)

			' no change is a no-op
			If (Me._failRate.Units = newUnits) Then Return

			Dim undo As New UndoPack("Change of failure rate for " & Me.GetTypeAndIDString() & " of """ & Me.myOwner.StringID & """ from " & Me._failRate.ToString("0.00000###") & " to " & Me.FailureRateRateOnly.ToString("0.00000###") & " " & newUnits.GetEnumDisplayValue("Name") & ".")
			Me.FailureRateUnits(undo) = newUnits

		End Set
	End Property

	''' <summary>
	''' Sets the units of the failure rate for the item, recording the change in <paramref name="undos"/>.
	''' </summary>
	Public WriteOnly Property FailureRateUnits(undos As IUndoPack) As FailureRate.UnitsEnum
		Set(newUnits As FailureRate.UnitsEnum)
			Dim oldVal = Me._failRate
			Me.FailureRate(undos) = New FailureRate(oldVal.Rate, newUnits)
			' This is true both when the units were the same and when the change was cancelled.
			If (Me.FailureRate.Equals(oldVal)) Then Return
			Me.RaisePropertyChanged(NameOf(Me.FailureRateUnits))
		End Set
	End Property


	''' <summary>Gets or sets the downtime of the item.</summary>
	<EventAffiliatedValue()>
	Public Property Downtime As TimeAccumulation
		Get
			Return Me._downtime
		End Get
		Set(value As TimeAccumulation)

			' no change is a no-op
			If (Me._downtime = value) Then Return

			Dim undo As New UndoPack("Change of down time for " & Me.GetTypeAndIDString() & " of """ & Me.myOwner.StringID & """ from " & Me.Downtime.ToPrimaryUnitsString("0.000###") & " to " & value.ToPrimaryUnitsString("0.000###") & ".")
			Me.Downtime(undo) = value

		End Set
	End Property

	''' <summary>Sets the downtime of the item, recording the change in <paramref name="undos"/>.</summary>
	Public WriteOnly Property Downtime(undos As IUndoPack) As TimeAccumulation
		Set(downtime As TimeAccumulation)

			If (Me._downtime = downtime) Then Return

			Me.UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(Me.Downtime), _downtime, downtime,
				Me.ChangingDowntimeEvent, Me.AfterChangingDowntimeEvent, Me.ChangedDowntimeEvent,
				Me.ChangeDowntimeCanceledEvent, AddressOf Me.RaisePropertyChanged, DOWNTIME_PROP,
				"Downtime change", String.Empty, undos, Nothing, True)

		End Set
	End Property

	''' <summary>Checks <see cref="Downtime"/> and returns any errors in errLog.</summary>
	''' <param name="errLog">The error log to put errors into.  If null, one will be created.</param>
	''' <returns><paramref name="errLog"/> or the created error log if any
	''' errors occur, null otherwise.</returns>
	Public Overridable Function CheckDowntime(Optional errLog As Log = Nothing) As Log

		Return Me.TestDowntime(Me.Downtime, errLog)

	End Function

	''' <summary>Tests a potential new value for <see cref="Downtime"/>.</summary>
	''' <param name="potential">The potential new value.</param>
	''' <param name="errLog">The error log to put errors, if any occur.  On input, if left null then one is created on output
	''' only if errors occur.  If provided the caller is responsible for using the log.</param>
	''' <returns><paramref name="errLog"/> or the created error log if any
	''' errors occur, null otherwise.</returns>
	Public Overridable Function TestDowntime(potential As TimeAccumulation, Optional errLog As Log = Nothing) _
			As Log

		ValidateLog(errLog)

		' repair time validation 
		Dim repTimeHrs As Double = potential.InPrimaryUnits
		If (repTimeHrs < 0.0) Then
			LOGENTMGR.AddEntryIf(ERRS.DT_LT_0, errLog, Me, TMODriver.LogEntryRegistry, Me.GetTypeAndIDString)
		End If
		If (repTimeHrs = 0.0) Then
			' The name is capitalized because {0} opens the DT_EQ_0 message.
			LOGENTMGR.AddEntryIf(ERRS.DT_EQ_0, errLog, Me, TMODriver.LogEntryRegistry, Me.GetTypeAndIDString.FirstCharUpper)
		End If

		' all done with validation
		Return errLog

	End Function

	''' <summary>Gets or sets the downtime of the item in original units.</summary>
	Public Property DowntimeInPrimaryUnits As Double
		Get
			Return _downtime.InPrimaryUnits()
		End Get
		Set(value As Double)

			' bail if nothing is changing
			If (Me.DowntimeInPrimaryUnits = value) Then Return

			' create undo messasge and setting pack
			Dim undo As New UndoPack("Change of down time for " & Me.GetTypeAndIDString() & " of """ & Me.myOwner.StringID & """ from " & Me.Downtime.ToPrimaryUnitsString("0.000###") & " to " & value.ToString("0.000###") & " " & Me.DowntimeUnits.ToString() & ".")

			' make change
			Me.DowntimeInPrimaryUnits(undo) = value

		End Set
	End Property

	''' <summary>Gets or sets the downtime of the item in original units, recording changes in <paramref name="undos"/>.</summary>
	Public Property DowntimeInPrimaryUnits(undos As IUndoPack) As Double
		Get
			Return _downtime.InPrimaryUnits()
		End Get
		Set(value As Double)
			' The current units are kept and only the number changes. For example, 2 HOURS set to
			' 3 gives 3 HOURS.
			Me.Downtime(undos) = New TimeAccumulation(value, Me._downtime.PrimaryUnits)
		End Set
	End Property

	''' <summary>Gets or sets the downtime units for the <see cref="Component"/>.</summary>
	Public Property DowntimeUnits As TimeAccumulation.Units
		Get
			Return Me._downtime.PrimaryUnits()
		End Get
		Set(value As TimeAccumulation.Units)

			' bail if nothing is changing
			If (Me._downtime.PrimaryUnits = value) Then Return

			' create undo messasge and setting pack
			Dim undo As New UndoPack("Change of down time for " & Me.GetTypeAndIDString() & " of """ & Me.myOwner.StringID & """ from " & Me.Downtime.ToPrimaryUnitsString("0.000###") & " to " & Me.DowntimeInPrimaryUnits.ToString("0.000###") & " " & value.ToString() & ".")

			' make change
			Me.DowntimeUnits(undo) = value

		End Set
	End Property

	''' <summary>Sets the downtime units for the <see cref="Component"/>.</summary>
	Public WriteOnly Property DowntimeUnits(undos As IUndoPack) As TimeAccumulation.Units
		Set(newUnits As TimeAccumulation.Units)

			If (Me._downtime.PrimaryUnits = newUnits) Then Return

			Dim oldVal = Me.Downtime
			' The number is kept and only the unit label changes, so the duration itself changes:
			' 2 HOURS switched to DAYS becomes 2 DAYS, not 1/12 of a day.
			Me.Downtime(undos) = New TimeAccumulation(Me._downtime.InPrimaryUnits, newUnits)
			' This is true when the change was cancelled, so DowntimeUnits is announced only after
			' a real change.
			If (Me.Downtime = oldVal) Then Return
			Me.RaisePropertyChanged(NameOf(Me.DowntimeUnits))

		End Set
	End Property

	''' <summary>Checks <see cref="DowntimeUnits"/> and returns any errors in errLog.</summary>
	''' <param name="errLog">The error log to put errors into.  If null, one will be created.</param>
	''' <returns><paramref name="errLog"/> or the created error log if any
	''' errors occur, null otherwise.</returns>
	Public Overridable Function CheckDowntimeUnits(Optional errLog As Log = Nothing) As Log

		Return Me.TestDowntimeUnits(Me.DowntimeUnits, errLog)

	End Function

	''' <summary>Tests a potential new value for <see cref="DowntimeUnits"/>.</summary>
	''' <param name="potential">The potential new value.</param>
	''' <param name="errLog">The error log to put errors, if any occur.  On input, if left null then one is created on output
	''' only if errors occur.  If provided the caller is responsible for using the log.</param>
	''' <returns><paramref name="errLog"/> or the created error log if any
	''' errors occur, null otherwise.</returns>
	Public Overridable Function TestDowntimeUnits(potential As TimeAccumulation.Units, Optional errLog As Log = Nothing) _
			As Log

		ValidateLog(errLog)

		' repair time units validation - restricted to only some units from TimeAccumulation 
		If (Not ALLOWED_DOWNTIME_UNITS.Contains(potential)) Then
			' The arguments are in the order of the placeholders: {0} is the units and {1} is the
			' component.
			LOGENTMGR.AddEntryIf(ERRS.BAD_DT_UNITS, errLog, Me, TMODriver.LogEntryRegistry, potential.ToString(), Me.GetTypeAndIDString())
		End If

		' all done with validation
		Return errLog

	End Function

	''' <summary>Verifies this instance can be used without exception as an end element in a function cutset.
	''' I.e., it can serve as a term in a Boolean equation.</summary>
	''' <param name="errLog">The error log to use to place errors.  If null, one will be created in need.</param>
	''' <returns>true if this can serve as a function equation term, false otherwise.</returns>
	Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log

		' The base checks run first, and all member checks then write into the same log.
		errLog = MyBase.VerifyUsability(errLog)

		' check members
		Me.CheckDowntime(errLog)
		' This is where disallowed downtime units are reported, since changing the units does not
		' test them.
		Me.CheckDowntimeUnits(errLog)
		Me.CheckFailureRate(errLog)

		' all done
		Return errLog

	End Function

	''' <summary>Detaches this item from its model and owner.</summary>
	Public Overrides Sub Detach()
		' After this, setters that build undo text from the owner cannot be used.
		Me.myOwner = Nothing
		MyBase.Detach()
	End Sub

#End Region ' Methods

#Region "Operators And Equals"
	''' <inheritdoc/>
	Public Overrides Function Equals(obj As Object) As Boolean

		' The = operator compares the Entity part by casting both sides to Entity, so Entity's
		' operator runs rather than this one. It then compares downtime and failure rate.
		If (obj Is Me) Then Return True
		Dim comp As Component = TryCast(obj, Component)
		If (comp Is Nothing) Then Return False

		' OK, now do compare
		Return (Me = comp)

	End Function

	Public Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean

		' If both are the same instance, we are equal.
		If (other Is Me) Then Return True

		' if full ID matching and base values are not equal, then false
		If (Not MyBase.Equals(other, idMap)) Then Return False

		' check that other is a component and well, equal.
		Dim comp = TryCast(other, Component)
		If (comp Is Nothing) Then Return False
		' Downtime is compared with its = operator and failure rate with Equals, the same way as
		' in the = operator.
		Return (Me._downtime = comp._downtime) AndAlso (Me._failRate.Equals(comp._failRate))

	End Function

	Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean

		' If both are the same instance, we are equal.
		If (other Is Me) Then Return True

		' if full ID matching and base values are not equal, then false
		If (Not MyBase.NonGUIDEquals(other)) Then Return False

		' check that other is a component and well, equal.
		Dim comp = TryCast(other, Component)
		If (comp Is Nothing) Then Return False
		' The values are compared the same way as in Equals, after the base comparison that leaves
		' out GUIDs.
		Return (Me._downtime = comp._downtime) AndAlso (Me._failRate.Equals(comp._failRate))

	End Function


	''' <summary>Defines the == operator for <see cref="Component"/>.</summary>
	''' <param name="o1">First <see cref="component"/></param>
	''' <param name="o2">Second <see cref="component"/></param>
	''' <returns><see langword="true"/> if the components are equal, <see langword="false"/> otherwise.</returns>
	Public Shared Operator =(o1 As Component, o2 As Component) As Boolean

		' If both are the same instance, we are equal.
		If (o1 Is o2) Then Return True

		' check base class data first
		If (Not (DirectCast(o1, Entity) = DirectCast(o2, Entity))) Then Return False

		' base values are equal, check component members are.
		' If all identical, they are equal
		If (o1._downtime <> o2._downtime) OrElse (Not o1._failRate.Equals(o2._failRate)) Then Return False

		Return True

	End Operator

	''' <summary>Defines the != operator for <see cref="Component"/>.</summary>
	''' <param name="o1">First <see cref="component"/></param>
	''' <param name="o2">Second <see cref="component"/></param>
	''' <returns><see langword="true"/> if the components are not equal, <see langword="false"/> otherwise.</returns>
	Public Shared Operator <>(o1 As Component, o2 As Component) As Boolean

		Return Not (o1 = o2)

	End Operator

#End Region ' Operators And Equals

#Region "Serialization"

	Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log

		' The archive keys come from NameOf, so renaming Downtime or FailureRate changes the keys
		' and older archives would no longer be read. Own values are written before the base
		' entry, matching the read order in Deserialize.
		into.AddObject(NameOf(Me.Downtime), Me.Downtime)
		into.AddObject(NameOf(Me.FailureRate), Me.FailureRate)
		Return MyBase.Serialize(typeTag, into, forAppVersion, errLog)

	End Function

	Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log

		' The fields are set directly, so loading raises no change events, runs no validation and
		' records no undo.
		Me._downtime = ExtractObject(Of TimeAccumulation)(from, NameOf(Me.Downtime), Me.StringID)
		Me._failRate = ExtractObject(Of FailureRate)(from, NameOf(Me.FailureRate), Me.StringID)

		Return MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

	End Function

#End Region ' Serialization

#Region "Class-wide Properties"

	''' <inheritdoc/>
	Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
		MyBase.GetEntryPrototypes(into)
		' The base prototypes come first, followed by this class's entries.
		into.AddRange(LOGENTMGR.AllPrototypes)
	End Sub

#End Region ' Class-wide Properties

#Region "Class-wide Methods"

	''' <inheritdoc />
	Public Overloads Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))

		' Base entries are registered before this class's entries.
		Entity.RegisterAllLogEntries(reg)
		LOGENTMGR.RegisterAllEntries(reg)

	End Sub

#End Region ' Class-wide Methods

#Region "Properties"


	''' <summary>Gets or sets the model that owns this.</summary>
	Protected WithEvents myOwner As IEntity

	''' <summary>Gets the model that owns this.</summary>
	Public ReadOnly Property Owner As IEntity
		Get
			Return Me.myOwner
		End Get
	End Property

#End Region ' Properties

#Region "Class Initialization"

	Shared Sub New()

		' initialize shared field(s)
		FAIL_RATE_PROP = GetType(Component).GetProperty(NameOf(Component.FailureRate), Type.EmptyTypes)
		' Type.EmptyTypes selects the parameterless property, because each of FailureRate and
		' Downtime also has an indexed overload taking an undo pack. These PropertyInfo values are
		' what the undoable changes report.
		DOWNTIME_PROP = GetType(Component).GetProperty(NameOf(Component.Downtime), Type.EmptyTypes)

		' initialize log and register entries
		LOGENTMGR = New LogEntryManager(Of Integer)(GetType(Component), false)

		' The capacity of 6 matches the six units added below.
		Dim allowedTimes As New List(Of TimeAccumulation.Units)(6)
		allowedTimes.Add(TimeAccumulation.Units.SECONDS)
		allowedTimes.Add(TimeAccumulation.Units.MINUTES)
		allowedTimes.Add(TimeAccumulation.Units.HOURS)
		allowedTimes.Add(TimeAccumulation.Units.DAYS)
		allowedTimes.Add(TimeAccumulation.Units.WEEKS)
		allowedTimes.Add(TimeAccumulation.Units.MONTHS)
		' This must be assigned before the prototypes below are made, because the BAD_DT_UNITS
		' text calls GetDowntimeUnitList, which reads this list.
		ALLOWED_DOWNTIME_UNITS = allowedTimes

		LOGENTMGR.Prototype(ERRS.FR_LT_0) = MakePrototype(LogCategories.Error,
			"The failure rate of {0} must be greater than or equal to 0.",
			"A failure rate less than 0 does not make sense for any component.  If the item never fails, then a " &
				"value of 0 is allowed.  However, even that is an unlikely scenario and a warning or other errors " &
				"may occur.",
			New String() {
				"The type and name of the component."
			})
		' This is a WRN, not an ERR, because a zero rate is allowed but cannot be scaled by
		' multipliers.
		LOGENTMGR.Prototype(ERRS.FR_EQ_0) = MakePrototype(LogCategories.Warning,
			"{0} should not have a baseline failure rate value of 0.  This will result in an inability to affect " &
				"the rate via multipliers.",
			"The way that technology upgrades may effect the failure rate of components is by multipliers.  So for " &
				"example, a change of some technology may half the failure rate of some component by applying a " &
				"multiplier of 0.5.  If the baseline failure rate for the component is 0, then it will be impossible " &
				"to change in this manner.  If that is desired, then you can safely ignore this message.  Also be " &
				"aware that a component with a failure rate of 0 cannot serve as a term in a function equation cutset",
			New String() {
				"The type and name of the component."
			})
		LOGENTMGR.Prototype(ERRS.DT_LT_0) = MakePrototype(LogCategories.Error,
			"The downtime of {0} must be greater than or equal to 0 time units.",
			"A downtime less than 0 does not make sense for any component.  If the item can be instantly fixed whenever it fails, then a " &
				"value of 0 is allowed.  However, even that is an unlikely scenario and a warning or other errors " &
				"may occur.",
			New String() {
				"The type and name of the component."
			})
		' The unit list is written into the text once, when the type is initialized.
		LOGENTMGR.Prototype(ERRS.BAD_DT_UNITS) = MakePrototype(LogCategories.Error,
			"{0} are not acceptable units for the downtime of {1}.",
			"The units that can be used for the downtime of any component are restricted to be one of " & GetDowntimeUnitList() & ".",
			New String() {
				"The units being checked for use as downtime units.",
				"The type and name of the component."
			})
		' This is a WRN, not an ERR, because a zero downtime is allowed but cannot be scaled by
		' multipliers.
		LOGENTMGR.Prototype(ERRS.DT_EQ_0) = MakePrototype(LogCategories.Warning,
			"{0} should not have a baseline downtime value of 0.  This will result in an inability to affect " &
				"the downtime via multipliers.",
			"The way that technology upgrades may effect the downtime of components is by multipliers.  So " &
				"for example, a change of some technology may half the downtime of some component by applying a multiplier " &
				"of 0.5.  If the baseline downtime for the component is 0, then it will be impossible to change in this manner.  " &
				"If that is desired, then you can safely ignore this message.  Also be aware that a component with a downtime of 0 " &
				"cannot serve as a term in a function equation cutset.",
			New String() {
				"The type and name of the component."
			})

		LOGENTMGR.AssertEntityType(GetType(Component))

	End Sub

#End Region ' Class Initialization

End Class
