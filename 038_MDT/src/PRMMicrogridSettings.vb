Imports System.Timers
Imports System.Reflection
Imports System.ComponentModel
Imports Microsoft.VisualBasic.FileIO.FileSystem

Imports Common.Util
Imports Common.Collections
Imports Common.Undoing
Imports Common.Serialization
Imports Common.Scenarios
Imports Common.Scenarios.XSL
Imports Common.Databinding
Imports Common.Entities
Imports Common.Identified
Imports Common.Time
Imports Common.Numeric
Imports Common.Exceptions
Imports Common.Events
Imports Common.Units
Imports Common.Distributions
Imports Common.ManagedUnits
Imports Common.GridData
Imports Common.Financial
Imports Common.Optimizing.DVariableComparers
Imports Common.Logging
Imports TMO_AC

''' -------------------------------------------------------------------------------------------------------------------
''' <summary>
''' Defines settings for an islanded microgrid simulation.  Not to be confused with a microgrid design -- these settings
''' are used to simulate a given microgrid design.  They will, however, cover capacities of the microgrid's assets as 
''' they will form the limits of operation since the microgrid cannot operate beyond its current capacities.
''' </summary>
''' 
''' <remarks>Accessed by: public (user).</remarks>
''' -------------------------------------------------------------------------------------------------------------------
<TypeNameAttribute("islanded simulator microgrid settings")>
Public Class PRMMicrogridSettings
	Inherits MicrogridEntity

#Region "Events Implementation"

       ''' ---------------------------------------------------------------------------------------------------------------
	''' <summary>
	''' Indicates an attempt to change the <see cref="UseInfiniteDieselFuel">infinite fuel</see> setting for a given 
	''' diesel fuel tank.
	''' </summary>
	''' 
	''' <remarks>Marks the event that the corresponding
	''' "AfterChangingUseInfiniteDieselFuel" event will be invoked next.  Please see 
	''' <see cref="AfterChangingUseInfiniteDieselFuel"/> for intended usage of this event.</remarks>
	''' ---------------------------------------------------------------------------------------------------------------
	Public Event ChangingUseInfiniteDieselFuel As EventHandler(Of PRMMicrogridSettings, ModifyingDependentValueEventArgs(Of DieselTank, Boolean))

       ''' ---------------------------------------------------------------------------------------------------------------
       ''' <summary>
       ''' Indicates an attempt to change the <see cref="UseInfiniteDieselFuel">infinite fuel</see> setting for a given 
       ''' diesel fuel tank.
       ''' </summary>
       ''' 
       ''' <remarks>An ideal location to check constraints and deny the change.  <see cref="UseInfiniteDieselFuel"/> 
       ''' should be taken into consideration when checking constraints.  This event is guaranteed to be invoked before 
       ''' the before operations, which are guaranteed to be invoked before the actual change occurs to allow the change 
       ''' if denied.</remarks>
       ''' ---------------------------------------------------------------------------------------------------------------
       Public Event AfterChangingUseInfiniteDieselFuel As EventHandler(Of PRMMicrogridSettings, ModifyingDependentValueEventArgs(Of DieselTank, Boolean))

       ''' ---------------------------------------------------------------------------------------------------------------
       ''' <summary>
       ''' Indicates the <see cref="UseInfiniteDieselFuel">infinite fuel</see> setting has been changed for a given 
       ''' diesel fuel tank.
       ''' </summary>
       ''' 
       ''' <remarks>Holds for actions intended to take place after the setting has been changed, for both the 
       ''' standard software component and side effects of viewers (e.g. user interface components).  Likely uses 
       ''' include sending updates to the user interface about the change and executing computations that invovle the
       ''' new value of <see cref="UseInfiniteDieselFuel"/>.  Please use the other events if those uses do not apply to
       ''' you.</remarks>
       ''' ---------------------------------------------------------------------------------------------------------------
       Public Event ChangedUseInfiniteDieselFuel As EventHandler(Of PRMMicrogridSettings, ModifiedDependentValueWithUndoEventArgs(Of DieselTank, Boolean))

       ''' ---------------------------------------------------------------------------------------------------------------
       ''' <summary>
       ''' Indicates an attempt to change the <see cref="UseInfiniteDieselFuel">infinite fuel</see> setting has been  
       ''' canceled for a given diesel fuel tank.
       ''' </summary>
       ''' 
       ''' <remarks>Provides a means for any component that may have marked the change as canceled in before events (via 
       ''' <see cref="CancelableListEditEventArgs"/>) to send any needed notifications about the denied changed.  
       ''' Avoid attempting to cancel events via this event as it is too late.</remarks>
       ''' ---------------------------------------------------------------------------------------------------------------
       Public Event ChangeUseInfiniteDieselFuelCanceled As EventHandler(Of PRMMicrogridSettings,
                                                                          ModifyDependentValueCanceledEventArgs(Of DieselTank, Boolean))

       ''' ---------------------------------------------------------------------------------------------------------------
       ''' <summary>
       ''' Indicates an attempt to change the <see cref="UseInfinitePropane">infinite fuel</see> setting for a given 
       ''' propane fuel tank.
       ''' </summary>
       ''' 
       ''' <remarks>Marks the event that the corresponding
       ''' "AfterChangingUseInfinitePropane" event will be invoked next.  Please see 
       ''' <see cref="AfterChangingUseInfinitePropane"/> for intended usage of this event.</remarks>
       ''' ---------------------------------------------------------------------------------------------------------------
       Public Event ChangingUseInfinitePropane As EventHandler(Of PRMMicrogridSettings, ModifyingDependentValueEventArgs(Of PropaneTank, Boolean))

       ''' ---------------------------------------------------------------------------------------------------------------
       ''' <summary>
       ''' Indicates an attempt to change the <see cref="UseInfinitePropane">infinite fuel</see> setting for a given 
       ''' propane fuel tank.
       ''' </summary>
       ''' 
       ''' <remarks>An ideal location to check constraints and deny the change.  <see cref="UseInfinitePropane"/> 
       ''' should be taken into consideration when checking constraints.  This event is guaranteed to be invoked before 
       ''' the before operations, which are guaranteed to be invoked before the actual change occurs to allow the change 
       ''' if denied.</remarks>
       ''' ---------------------------------------------------------------------------------------------------------------
       Public Event AfterChangingUseInfinitePropane As EventHandler(Of PRMMicrogridSettings, ModifyingDependentValueEventArgs(Of PropaneTank, Boolean))

       ''' ---------------------------------------------------------------------------------------------------------------
       ''' <summary>
       ''' Indicates the <see cref="UseInfinitePropane">infinite fuel</see> setting has been changed for a given 
       ''' propane fuel tank.
       ''' </summary>
       ''' 
       ''' <remarks>Holds for actions intended to take place after the setting has been changed, for both the 
       ''' standard software component and side effects of viewers (e.g. user interface components).  Likely uses 
       ''' include sending updates to the user interface about the change and executing computations that invovle the
       ''' new value of <see cref="UseInfinitePropane"/>.  Please use the other events if those uses do not apply to
       ''' you.</remarks>
       ''' ---------------------------------------------------------------------------------------------------------------
       Public Event ChangedUseInfinitePropane As EventHandler(Of PRMMicrogridSettings, ModifiedDependentValueWithUndoEventArgs(Of PropaneTank, Boolean))

       ''' ---------------------------------------------------------------------------------------------------------------
       ''' <summary>
       ''' Indicates an attempt to change the <see cref="UseInfinitePropane">infinite fuel</see> setting has been  
       ''' canceled for a given propane fuel tank.
       ''' </summary>
       ''' 
       ''' <remarks>Provides a means for any component that may have marked the change as canceled in before events (via 
       ''' <see cref="CancelableListEditEventArgs"/>) to send any needed notifications about the denied changed.  
       ''' Avoid attempting to cancel events via this event as it is too late.</remarks>
       ''' ---------------------------------------------------------------------------------------------------------------
       Public Event ChangeUseInfinitePropaneCanceled As EventHandler(Of PRMMicrogridSettings,
                                                                        ModifyDependentValueCanceledEventArgs(Of PropaneTank, Boolean))


#End Region 'Events Implementation

#Region "Fields"

	''' <summary>
	''' Holds the settings used to perform startup control (see <see cref="StartupControllerSettings"></see>/>).
	''' </summary>
	Private _startContSets As StartupControllerSettings

	''' <summary>
	''' Holds the settings used to perform isolation and dispatch control (see <see cref="MicrogridControllerSettings"></see>/>).
	''' </summary>
	Private _mgContSets As MicrogridControllerSettings

	''' <summary>
	''' Holds the settings used to perform diesel refueling control (see <see cref="<RefuelingStrategySettings"></see>/>).
	''' </summary>
	Private _dieselRefuelStratSets As RefuelingStrategySettings

	''' <summary>
	''' Holds the settings used to perform propane refueling control (see <see cref="<RefuelingStrategySettings"></see>/>).
	''' </summary>
	Private _propaneRefuelStratSets As RefuelingStrategySettings

	''' <summary>
	''' Holds the settings used to perform grid tied control (see <see cref="<GridTiedControllerSettings"></see>/>).
	''' </summary>
	Private _gtContSets As GridTiedControllerSettings

	''' <summary>
	''' Holds the values of the <see cref="UseInfiniteDieselFuel"/> flag, by diesel tank.
	''' </summary>
	Private _dFuelSettings As UIDDictionary(Of DieselTank, Boolean)

	''' <summary>
	''' Holds the values of the <see cref="UseInfinitePropane"/> flag, by propane tank.
	''' </summary>
	Private _pFuelSettings As UIDDictionary(Of PropaneTank, Boolean)

	''' <summary>
	''' Hold data used in resolving and unresolving references.
	''' </summary>
	Private _resDat As ResolveData

#End Region 'Fields

#Region "Constants"

	''' <summary>
	''' Defines the <see cref="PropertyInfo"/> for the <see cref="UseInfiniteDieselFuel"/> property.
	''' </summary>
	Private Shared ReadOnly INF_DFUEL_PROP As PropertyInfo = GetType(PRMMicrogridSettings).GetProperty("UseInfiniteDieselFuel",
																						   {GetType(DieselTank)})

	''' <summary>
	''' Defines the <see cref="PropertyInfo"/> for the <see cref="UseInfinitePropane"/> property.
	''' </summary>
	Private Shared ReadOnly INF_PFUEL_PROP As PropertyInfo = GetType(PRMMicrogridSettings).GetProperty("UseInfinitePropane",
																						   {GetType(PropaneTank)})

	''' <summary>
	''' Manages the log entries of this type.
	''' </summary>
	Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(PRMMicrogridSettings), False)

	''' <summary>
	''' Tag of the infinite fuel settings in serialized data.
	''' </summary>
	Private Const INF_FUEL_SET_TAG As String = "InfiniteFuelSettings"

	''' <summary>
	''' Tag of the microgrid ID in serialized data.
	''' </summary>
	Private Const MG_ID_TAG As String = "MicrogridID"

	''' <summary>
	''' Identifies the log entries of this type.
	''' </summary>
	Private Enum ERRS As Integer
		''' <summary>
		''' This value is the key of the prototype set in the shared constructor. Any new entry
		''' needs a prototype there as well.
		''' </summary>
		INF_FUEL_ON_VARIBLE_TANK = 0
	End Enum

#End Region 'Constants

#Region "Properties"

	''' <summary>
	''' Gets the name of this type for display purposes.
	''' </summary>
	Public Overrides ReadOnly Property TypeName As String
		Get
			Return GetTypeName(Me)
		End Get
	End Property

	''' <summary>
	''' Gets settings used to perform startup control.
	''' </summary>
	''' 
	''' <value>Settings used to perform startup control.  General startup control behaviors are those from the base case.
	''' Certain generation options may, however, override these behaviors.</value>
	Public ReadOnly Property StartupControllerSettings As StartupControllerSettings
		Get
			Return _startContSets
		End Get
	End Property

	''' <summary>
	''' Gets settings used to perform microgrid control.
	''' </summary>
	''' 
	''' <value>Settings used to perform microgrid control (i.e. isolation and dispatch).</value>
	Public ReadOnly Property MicrogridControllerSettings As MicrogridControllerSettings
		Get
			Return _mgContSets
		End Get
	End Property

	''' <summary>
	''' Gets settings used to perform grid tied control.
	''' </summary>
	''' 
	''' <value>Settings used to perform grid tied control.</value>
	Public ReadOnly Property GridTiedControllerSettings As GridTiedControllerSettings
		Get
			Return _gtContSets
		End Get
	End Property

	''' <summary>
	''' Gets settings used to perform diesel refueling control.
	''' </summary>
	''' 
	''' <value>Settings used to perform diesel refueling control.</value>
	Public ReadOnly Property DieselRefuelingStrategySettings As RefuelingStrategySettings
		Get
			Return _dieselRefuelStratSets
		End Get
	End Property

	''' <summary>
	''' Gets settings used to perform propane refueling control.
	''' </summary>
	''' 
	''' <value>Settings used to perform propane refueling control.</value>
	Public ReadOnly Property PropaneRefuelingStrategySettings As RefuelingStrategySettings
		Get
			Return _propaneRefuelStratSets
		End Get
	End Property

	''' <summary>
	''' Gets/sets whether a given diesel fuel tank should use infinite fuel during the microgrid's operation.
	''' </summary>
	'''
	''' <param name="ofTank">The tank of interest.</param>
	''' 
	''' <value>True if <paramref name="ofTank"/> should use infinite fuel, false, otherwise.  False is always used if a 
	''' tank is not found in the settings.</value>
	Default Public Property UseInfiniteDieselFuel(ByVal ofTank As DieselTank) As Boolean
		Set
			Dim ups As New UndoPack("Change of infinite diesel fuel setting for " & ofTank.GetTypeAndIDString() &
					 " in " & GetTypeAndIDString() & " from " & UseInfiniteDieselFuel(ofTank) & " to " & value & ".")
			UseInfiniteDieselFuel(ofTank, ups) = value
		End Set
		Get
			Dim toRet As Boolean
			Dim val As Boolean = False
			' A tank with no entry reads as False, the same as one explicitly set to False.
			If _dFuelSettings.TryGetValue(ofTank, val) Then
				toRet = val
			Else
				toRet = False
			End If

			Return toRet
		End Get
	End Property

	''' <summary>
	''' Sets whether a given diesel fuel tank should use infinite fuel during the microgrid's operation.
	''' </summary>
	''' 
	''' <param name="ofTank">The tank of interest.</param>
	''' <param name="undos">Collects undo operations that are produced by this action so they can be undone at a later
	''' time.  This includes all changes (e.g. side effects) caused by this method, including changes via the events
	''' this action causes.</param>
	Default Public WriteOnly Property UseInfiniteDieselFuel(ByVal ofTank As DieselTank, ByVal undos As IUndoPack) As Boolean
		Set
			' The old value is read through the getter, so a tank with no entry reports False
			' as its old value.
			Dim oldV As Boolean = UseInfiniteDieselFuel(ofTank)
			Dim args As New ModifyingDependentValueEventArgs(Of DieselTank, Boolean)(oldV, value, ofTank, "Use infinite diesel fuel change")
			' Handlers of the Changing event can set Cancel. A canceled change never reaches
			' the AfterChanging event.
			RaiseEvent ChangingUseInfiniteDieselFuel(Me, args)

			'Cancelable
			If Not args.Cancel Then RaiseEvent AfterChangingUseInfiniteDieselFuel(Me, args)

			'Change and continuous
			If Not args.Cancel Then
				' The undo record is added before the value is written. It uses INF_DFUEL_PROP
				' with ofTank as the index. If the property is renamed or its index type
				' changes, the reflected PropertyInfo no longer matches and undo cannot
				' restore the value.
				undos.Add(New UndoablePropertyChange(Me, INF_DFUEL_PROP, oldV, value, ofTank))
				_dFuelSettings(ofTank) = value
				RaiseEvent ChangedUseInfiniteDieselFuel(Me, New ModifiedDependentValueWithUndoEventArgs(Of DieselTank, Boolean)(args, undos))
				' Diesel and propane changes both report the name UseInfiniteFuel. A listener
				' keyed on that name hears both kinds.
				RaisePropertyChanged("UseInfiniteFuel")
			Else
				' This is raised whether the cancel came from the Changing handlers or the
				' AfterChanging handlers. Nothing is written and no undo is recorded.
				RaiseEvent ChangeUseInfiniteDieselFuelCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of DieselTank, Boolean)(args))
			End If
		End Set
	End Property

	''' <summary>
	''' Checks that the there is a value for <see cref="UseInfiniteDieselFuel"/> for all given diesel tanks IF they have 
	''' a variable sized design.
	''' </summary>
	''' 
	''' <param name="errLog">Validation errors are logged to this log if not Nothing and not recieving a
	''' <see>ValidationError.IsIgnored</see> of true.</param>
	''' 
	''' <returns><paramref name="errLog"/> or the new log with errors if no log exists or recieves an error, 
	''' otherwise.</returns>
	Public Overridable Function CheckUseInfiniteDieselFuelSettings(Optional ByVal errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		' Only tanks that have an entry are checked. A tank never set reads False, so it could
		' not trigger the warning anyway.
		For Each k In _dFuelSettings.Keys
			CheckUseInfiniteDieselFuelSettings(k, errLog)
		Next

		Return errLog
	End Function

	''' <summary>
	''' Checks that the there is a value for <see cref="UseInfiniteDieselFuel"/> for a given diesel tank IF it has 
	''' a variable sized design.
	''' </summary>
	''' 
	''' <param name="forTank">The tank of interest.</param>
	''' <param name="errLog">Validation errors are logged to this log if not Nothing and not recieving a
	''' <see>ValidationError.IsIgnored</see> of true.</param>
	''' 
	''' <returns><paramref name="errLog"/> or the new log with errors if no log exists or recieves an error, 
	''' otherwise.</returns>
	Public Overridable Function CheckUseInfiniteDieselFuelSettings(ByVal forTank As DieselTank, Optional ByVal errLog As Log = Nothing) _
		As Log
		ValidateLog(errLog)

		'Check if the given tank has a variable size and enablement for the tank is specified (i.e. if it has an infinite 
		'fuel setting)
		If forTank.Specifications.Count > 1 AndAlso UseInfiniteDieselFuel(forTank) Then
			'Has variable size

			Dim cap As Double = -1
			' -1 means both "no capacity seen yet" and "capacities differ". Null specs are
			' skipped. For example, capacities 500, 500 and a null spec leave cap at 500, so
			' there is no warning. Capacities 500 and 1000 reset cap to -1 and stop the loop.
			For Each spec In forTank.Specifications
				If Not spec.IsNull Then
					If cap = -1 Then
						cap = spec.Capacity
					Else
						If spec.Capacity <> cap Then
							cap = -1
							Exit For
						End If
					End If
				End If
			Next

			' -1 here means the non-null specs had differing capacities, or there were no
			' non-null specs at all. Both cases produce the warning.
			If cap = -1 Then
				' The two strings fill {0} (the tank) and {1} (its microgrid) of the prototype
				' message set up in the shared constructor.
				LOGENTMGR.AddEntryIf(ERRS.INF_FUEL_ON_VARIBLE_TANK,
									 errLog,
									 Me,
									 Driver.LogEntryRegistry,
									 FirstCharUpper(forTank.GetTypeAndIDString()),
									 FirstCharUpper(forTank.Microgrid.GetTypeAndIDString()))
			End If
		End If

		Return errLog
	End Function

	''' <summary>
	''' Gets/sets whether a given propane fuel tank should use infinite fuel during the microgrid's operation.
	''' </summary>
	'''
	''' <param name="ofTank">The tank of interest.</param>
	''' 
	''' <value>True if <paramref name="ofTank"/> should use infinite fuel, false, otherwise.  False is always used if a 
	''' tank is not found in the settings.</value>
	Public Property UseInfinitePropane(ByVal ofTank As PropaneTank) As Boolean
		Set
			Dim ups As New UndoPack("Change of infinite diesel fuel setting for " & ofTank.GetTypeAndIDString() &
					 " in " & GetTypeAndIDString() & " from " & UseInfinitePropane(ofTank) & " to " & value & ".")
			UseInfinitePropane(ofTank, ups) = value
		End Set
		Get
			Dim toRet As Boolean
			Dim val As Boolean = False
			If _pFuelSettings.TryGetValue(ofTank, val) Then
				toRet = val
			Else
				toRet = False
			End If

			Return toRet
		End Get
	End Property

	''' <summary>
	''' Sets whether a given propane fuel tank should use infinite fuel during the microgrid's operation.
	''' </summary>
	''' 
	''' <param name="ofTank">The tank of interest.</param>
	''' <param name="undos">Collects undo operations that are produced by this action so they can be undone at a later
	''' time.  This includes all changes (e.g. side effects) caused by this method, including changes via the events
	''' this action causes.</param>
	Public WriteOnly Property UseInfinitePropane(ByVal ofTank As PropaneTank, ByVal undos As IUndoPack) As Boolean
		Set
			Dim oldV As Boolean = UseInfinitePropane(ofTank)
			Dim args As New ModifyingDependentValueEventArgs(Of PropaneTank, Boolean)(oldV, value, ofTank, "Use infinite diesel fuel change")
			RaiseEvent ChangingUseInfinitePropane(Me, args)

			'Cancelable
			If Not args.Cancel Then RaiseEvent AfterChangingUseInfinitePropane(Me, args)

			'Change and continuous
			If Not args.Cancel Then
				' Same pattern as for diesel: the undo record goes through INF_PFUEL_PROP,
				' indexed by ofTank, so its lookup must keep matching this property.
				undos.Add(New UndoablePropertyChange(Me, INF_PFUEL_PROP, oldV, value, ofTank))
				_pFuelSettings(ofTank) = value
				RaiseEvent ChangedUseInfinitePropane(Me, New ModifiedDependentValueWithUndoEventArgs(Of PropaneTank, Boolean)(args, undos))
				RaisePropertyChanged("UseInfiniteFuel")
			Else
				RaiseEvent ChangeUseInfinitePropaneCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of PropaneTank, Boolean)(args))
			End If
		End Set
	End Property

	''' <summary>
	''' Checks that the there is a value for <see cref="UseInfinitePropane"/> for all given propane tanks IF they 
	''' have a variable sized design.
	''' </summary>
	''' 
	''' <param name="errLog">Validation errors are logged to this log if not Nothing and not recieving a
	''' <see>ValidationError.IsIgnored</see> of true.</param>
	''' 
	''' <returns><paramref name="errLog"/> or the new log with errors if no log exists or recieves an error, 
	''' otherwise.</returns>
	Public Overridable Function CheckUseInfinitePropaneSettings(Optional ByVal errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		For Each k In _pFuelSettings.Keys
			CheckUseInfinitePropaneSettings(k, errLog)
		Next

		Return errLog
	End Function

	''' <summary>
	''' Checks that the there is a value for <see cref="UseInfinitePropane"/> for a given propane tank IF it 
	''' has a variable sized design.
	''' </summary>
	''' 
	''' <param name="forTank">The tank of interest.</param>
	''' <param name="errLog">Validation errors are logged to this log if not Nothing and not recieving a
	''' <see>ValidationError.IsIgnored</see> of true.</param>
	''' 
	''' <returns><paramref name="errLog"/> or the new log with errors if no log exists or recieves an error, 
	''' otherwise.</returns>
	Public Overridable Function CheckUseInfinitePropaneSettings(ByVal forTank As PropaneTank, Optional ByVal errLog As Log = Nothing) _
		As Log
		ValidateLog(errLog)

		'Check if the given tank has a variable size and enablement for the tank is specified (i.e. if it has an infinite 
		'fuel setting)
		If forTank.Specifications.Count > 1 AndAlso UseInfinitePropane(forTank) Then
			'Has variable size

			Dim cap As Double = -1
			' The same -1 sentinel as in the diesel check. For example, capacities 200 and 200
			' pass, while 200 and 400 produce a warning.
			For Each spec In forTank.Specifications
				If Not spec.IsNull Then
					If cap = -1 Then
						cap = spec.Capacity
					Else
						If spec.Capacity <> cap Then
							cap = -1
							Exit For
						End If
					End If
				End If
			Next

			If cap = -1 Then
				LOGENTMGR.AddEntryIf(ERRS.INF_FUEL_ON_VARIBLE_TANK,
									 errLog,
									 Me,
									 Driver.LogEntryRegistry,
									 FirstCharUpper(forTank.GetTypeAndIDString()),
									 FirstCharUpper(forTank.Microgrid.GetTypeAndIDString()))
			End If
		End If

		Return errLog
	End Function

	''' <summary>
	''' Checks if the <see cref="StartupControllerSettings">start up controller settings</see> can be used to control a 
	''' microgrid via the islanded simulation.
	''' </summary>
	''' 
	''' <param name="errLog">Validation errors are logged to this log if not Nothing and not recieving a
	''' <see>ValidationError.IsIgnored</see> of true.</param>
	''' 
	''' <retuns><paramref name="errLog"/> or the new log with errors if no log exists or recieves an error, 
	''' otherwise.</retuns>
	Public Overridable Function CheckStartController(Optional ByVal errLog As Log = Nothing) As Log
		If _startContSets IsNot Nothing Then
			Return _startContSets.VerifyUsability(errLog)
		Else
			' A missing settings object is not reported as an error.
			Return ValidateLog(errLog)
		End If
	End Function

	''' <summary>
	''' Checks if the <see cref="MicrogridControllerSettings">microgrid controller settings</see> can be used to control a 
	''' microgrid via the islanded simulation.
	''' </summary>
	''' 
	''' <param name="errLog">Validation errors are logged to this log if not Nothing and not recieving a
	''' <see>ValidationError.IsIgnored</see> of true.</param>
	''' 
	''' <retuns><paramref name="errLog"/> or the new log with errors if no log exists or recieves an error, 
	''' otherwise.</retuns>
	Public Overridable Function CheckMicrogridController(Optional ByVal errLog As Log = Nothing) As Log
		If _mgContSets IsNot Nothing Then
			Return _mgContSets.VerifyUsability(errLog)
		Else
			Return ValidateLog(errLog)
		End If
	End Function

	''' <summary>
	''' Checks if the <see cref="GridTiedControllerSettings">grid tied controller settings</see> can be used to control a 
	''' microgrid via the islanded simulation.
	''' </summary>
	''' 
	''' <param name="errLog">Validation errors are logged to this log if not Nothing and not recieving a
	''' <see>ValidationError.IsIgnored</see> of true.</param>
	''' 
	''' <retuns><paramref name="errLog"/> or the new log with errors if no log exists or recieves an error, 
	''' otherwise.</retuns>
	Public Overridable Function CheckGridTiedController(Optional ByVal errLog As Log = Nothing) As Log
		If _gtContSets IsNot Nothing Then
			Return _gtContSets.VerifyUsability(errLog)
		Else
			Return ValidateLog(errLog)
		End If
	End Function

	''' <summary>
	''' Checks if the <see cref="DieselRefuelingStrategySettings">refueling strategy settings</see> of diesel can be used to 
	''' control a microgrid via the islanded simulation.
	''' </summary>
	''' 
	''' <param name="errLog">Validation errors are logged to this log if not Nothing and not recieving a
	''' <see>ValidationError.IsIgnored</see> of true.</param>
	''' 
	''' <retuns><paramref name="errLog"/> or the new log with errors if no log exists or recieves an error, 
	''' otherwise.</retuns>
	Public Overridable Function CheckDieselRefuelingStrategy(Optional ByVal errLog As Log = Nothing) As Log
		If _dieselRefuelStratSets IsNot Nothing Then
			Return _dieselRefuelStratSets.VerifyUsability(errLog)
		Else
			Return ValidateLog(errLog)
		End If
	End Function

	''' <summary>
	''' Checks if the <see cref="PropaneRefuelingStrategySettings">refueling strategy settings</see> of propane can be 
	''' used to control a microgrid via the islanded simulation.
	''' </summary>
	''' 
	''' <param name="errLog">Validation errors are logged to this log if not Nothing and not recieving a
	''' <see>ValidationError.IsIgnored</see> of true.</param>
	''' 
	''' <retuns><paramref name="errLog"/> or the new log with errors if no log exists or recieves an error, 
	''' otherwise.</retuns>
	Public Overridable Function CheckPropaneRefuelingStrategy(Optional ByVal errLog As Log = Nothing) As Log
		If _propaneRefuelStratSets IsNot Nothing Then
			Return _propaneRefuelStratSets.VerifyUsability(errLog)
		Else
			Return ValidateLog(errLog)
		End If
	End Function

#End Region 'Properties

#Region "Methods"

#Region "Logging"

	''' <summary>
	''' Adds the log entry prototypes of this type to the given list.
	''' </summary>
	''' 
	''' <param name="into">The list to which to add the prototypes.</param>
	Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
		MyBase.GetEntryPrototypes(into)
		' The base prototypes are added first, then this type's own.
		into.AddRange(LOGENTMGR.AllPrototypes)
	End Sub

	''' <summary>
	''' Registers all log entries of this type with the given registry.
	''' </summary>
	''' 
	''' <param name="reg">The registry with which to register the entries.</param>
	Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
		Entity.RegisterAllLogEntries(reg)
		' Base entity entries are registered before this type's own.
		LOGENTMGR.RegisterAllEntries(reg)
	End Sub

#End Region 'Logging

#Region "Install"

	''' <summary>
	''' Throws an error as this object cannot be installed in a microgrid.
	''' </summary>
	''' 
	''' <param name="into">The microgrid into which this is to be installed, as a child.  Cannot be its parent 
	''' already.</param>
	''' 
	''' <exception cref="ApplicationError">Always thrown.</exception>
	Public Overrides Sub Install(ByVal into As Microgrid, Optional ByVal undos As IUndoPack = Nothing)
		' Always throws. The owning microgrid is set through ResetMicrogrid instead.
		Throw New ApplicationError("Cannot install PRM microgrid settings into a microgrid.")
	End Sub

	''' <summary>
	''' Throws an error as this object cannot be installed in a site.
	''' </summary>
	''' 
	''' <param name="into">The site into which this is to be installed, as a child.  Cannot be its parent 
	''' already.</param>
	''' <param name="undos">Collects undo operations that are produced by this action so they can be undone at a later
	''' time.  This includes all changes (e.g. side effects) caused by this method, including changes via the events
	''' this action causes.</param>
	'''
	''' <exception cref="ApplicationError">Always thrown.</exception>
	Public Overrides Sub Install(ByVal into As Site, Optional ByVal undos As IUndoPack = Nothing)
		' Always throws, for the same reason as the microgrid overload.
		Throw New ApplicationError("Cannot install PRM microgrid settings into a site.")
	End Sub

#End Region 'Install

#Region "Clone"

	''' <summary>
	''' Clones this settings object.
	''' </summary>
	'''
	''' <param name="copyUID">Indicates the UID should be copied.  True to copy it.  False to give the copy a new UID.</param>
	'''
	''' <returns>A new copy of this settings object.</returns>
	Public Overloads Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
		' Goes through the copy constructor, so the clone's tank settings stay pending until
		' ResolveAllReferences(Site) is called on it.
		Return New PRMMicrogridSettings(Me, copyUID)
	End Function

	''' <summary>
	''' Clones this settings object.
	''' </summary>
	'''
	''' <param name="forMG">The microgrid the clone will belong to.</param>
	''' <param name="copyUID">Indicates the UID should be copied.  True to copy it.  False to give the copy a new UID.</param>
	'''
	''' <returns>A new copy of this settings object.</returns>
	Public Overloads Overrides Function Clone(ByVal forMG As Microgrid, Optional ByVal copyUID As Boolean = False) _
		As IMicrogridEntity
		' The clone's pending microgrid ID is forMG's GUID, or Guid.Empty when forMG is
		' Nothing.
		Return New PRMMicrogridSettings(Me, forMG, copyUID)
	End Function

#End Region 'Clone

#Region "Validation"

	''' <summary>
	''' Default implementation of <see cref="IUserVerifiable.CheckIsOwned">ownership check</see>.  
	''' </summary>
	''' 
	''' <param name="errLog">Validation errors are logged to this log if not Nothing and not recieving a
	''' <see>ValidationError.IsIgnored</see> of true.</param>
	''' 
	''' <retuns><paramref name="errLog"/> or the new log with errors if no log exists or recieves an error, 
	''' otherwise.</retuns>
	''' 
	''' <remarks>Simply returns <paramref name="errLog"/>.</remarks>
	Public Overrides Function CheckIsOwned(Optional ByVal errLog As Log = Nothing) As Log
		' Ownership is not checked beyond validating the log.
		Return ValidateLog(errLog)
	End Function

	''' <summary>
	''' Overridden to test the settings for compatibility.
	''' </summary>
	Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
		' The base checks run first. Every check below writes into the same log and runs even
		' after an earlier one has logged an error.
		errLog = MyBase.VerifyUsability(errLog)

		'Check obej components
		CheckMicrogridController(errLog)
		CheckStartController(errLog)
		CheckGridTiedController(errLog)
		CheckDieselRefuelingStrategy(errLog)
		CheckPropaneRefuelingStrategy(errLog)

		' The tank checks come last and only cover tanks that already have an entry in the
		' dictionaries.
		CheckUseInfiniteDieselFuelSettings(errLog)
		CheckUseInfinitePropaneSettings(errLog)

		Return errLog
	End Function

	''' <summary>
	''' Checks the <see cref="Note.Value">notes</see> of all or the first <see cref="Note.IsToDo">ToDo</see> 
	''' <see cref="Note">note</see> attached to any items within this object that derive from <see cref="Entity"/>.
	''' The first note found will result in a log entry specifying the item, the start of the note body, the note ID,
	''' and it's author.
	''' </summary>
	'''
	''' <param name="toDoLog">The log to which all logging will take place.  If Nothing, a log is created, but nothing will
	''' be done with it.  Entries will be made in the "381. To Do" category.  If not Nothing, new entries are appended to
	''' the end.</param>
	''' <param name="ignoreCase">True to ignore case in searching for a ToDo note, false to consider it.</param>
	'''
	''' <returns><paramref name="toDoLog">toDoLog</paramref> or the new log created if <paramref name="toDoLog">toDoLog</paramref>
	''' is Nothing.</returns>
	Public Overrides Function CheckNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) _
		As Log
		If _dieselRefuelStratSets IsNot Nothing Then
			Return _dieselRefuelStratSets.CheckNotesForToDos(toDoLog, ignoreCase)
		ElseIf _propaneRefuelStratSets IsNot Nothing Then
			Return _propaneRefuelStratSets.CheckNotesForToDos(toDoLog, ignoreCase)
		ElseIf _mgContSets IsNot Nothing Then
			Return _mgContSets.CheckNotesForToDos(toDoLog, ignoreCase)
		ElseIf _gtContSets IsNot Nothing Then
			Return _gtContSets.CheckNotesForToDos(toDoLog, ignoreCase)
		ElseIf _startContSets IsNot Nothing Then
			Return _startContSets.CheckNotesForToDos(toDoLog, ignoreCase)
		Else
			Return MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
		End If
	End Function

#End Region 'Validation

#Region "Equality Comparers"

	''' <summary>
	''' Compares this object with another based on the details (see below).
	''' </summary>
	''' 
	''' <param name="obj">The object to be compared to for equality.</param>
	''' 
	''' <returns>True if <paramref name="obj">obj</paramref> is equal to this one.  The definition of equality for this 
	''' method relies on the results of <paramref name="obj">obj</paramref>'s Equals(other) method (where other refers to 
	''' this object).</returns>
	Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
		If obj Is Me Then
			Return True
		Else
			Dim objSet As PRMMicrogridSettings = TryCast(obj, PRMMicrogridSettings)
			If objSet Is Nothing Then Return False
			' This defers to the = operator, which compares the base entity, every settings
			' object and both tank dictionaries.
			Return Me = objSet
		End If
	End Function

	''' <summary>
	''' Compares this object with another for equality based on the values of members that are anticipated to be persistent
	''' between sessions.  
	''' </summary>
	''' 
	''' <param name="other">The other object to which to compare this one.</param>
	''' <param name="idMap">Allows "old" IDs (current IDs of this object with UID's of the other) within this object and 
	''' <paramref name="other">other</paramref> to be modified to match this one.  Provide null if no 
	''' such map is available.  Only immediate children are mapped (non-recursive mapping).</param>
	''' 
	''' <returns>True if the given object is the same as this one, false if not.</returns>
	Public Overrides Overloads Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
		If other Is Me Then
			Return True
		Else
			Dim typedOther As PRMMicrogridSettings = TryCast(other, PRMMicrogridSettings)
			If typedOther Is Nothing Then
				Return False
			Else
				' Base data is compared first, then each controller and refueling settings
				' object, then the tank dictionaries. The first difference found ends the
				' comparison.
				If Not MyBase.Equals(typedOther, idMap) Then
					Return False
				ElseIf Not _startContSets.Equals(typedOther._startContSets, idMap) Then
					Return False
				ElseIf Not _mgContSets.Equals(typedOther._mgContSets, idMap) Then
					Return False
				ElseIf Not _dieselRefuelStratSets.Equals(typedOther._dieselRefuelStratSets, idMap) Then
					Return False
				ElseIf Not _propaneRefuelStratSets.Equals(typedOther._propaneRefuelStratSets, idMap) Then
					Return False
				ElseIf Not _gtContSets.Equals(typedOther._gtContSets, idMap) Then
					Return False
				ElseIf Not CheckTankEquality(Of DieselTank)(_dFuelSettings, typedOther._dFuelSettings, idMap) Then
					Return False
				ElseIf Not CheckTankEquality(Of PropaneTank)(_pFuelSettings, typedOther._pFuelSettings, idMap) Then
					Return False
				Else
					Return True
				End If
			End If
		End If
	End Function

	''' <summary>
	''' Compares this object with another for equality based on the values of members that are to be independently
	''' managed for those coming from the core case and a given scenario.  
	''' </summary>
	''' 
	''' <param name="other">The other object to which to compare this one.</param>
	''' 
	''' <remarks>This comparison excludes data (e.g. UID) that are is specific to a project and not intended to serve 
	''' as a link between projects.</remarks>
	Public Overrides Overloads Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
		If other Is Me Then
			Return True
		Else
			Dim typedOther As PRMMicrogridSettings = TryCast(other, PRMMicrogridSettings)
			If typedOther Is Nothing Then
				Return False
			Else
				' Same order as Equals, but UIDs are left out at every level.
				If Not MyBase.NonGUIDEquals(other) Then
					Return False
				ElseIf Not _startContSets.NonGUIDEquals(typedOther._startContSets) Then
					Return False
				ElseIf Not _mgContSets.NonGUIDEquals(typedOther._mgContSets) Then
					Return False
				ElseIf Not _dieselRefuelStratSets.NonGUIDEquals(typedOther._dieselRefuelStratSets) Then
					Return False
				ElseIf Not _propaneRefuelStratSets.NonGUIDEquals(typedOther._propaneRefuelStratSets) Then
					Return False
				ElseIf Not _gtContSets.NonGUIDEquals(typedOther._gtContSets) Then
					Return False
				ElseIf Not CheckTankNonGUIDEquality(Of DieselTank)(_dFuelSettings, typedOther._dFuelSettings) Then
					Return False
				ElseIf Not CheckTankNonGUIDEquality(Of PropaneTank)(_pFuelSettings, typedOther._pFuelSettings) Then
					Return False
				Else
					Return True
				End If
			End If
		End If
	End Function

	''' <summary>
	''' Compares this object with another based on the details (see below).
	''' </summary>
	''' 
	''' <param name="o1">The first object to compare.</param>
	''' <param name="o2">The second object to compare.</param>
	''' 
	''' <returns>True if <paramref name="o1">o1</paramref> is equal to <paramref name="o2">o2</paramref>.  The definition of 
	''' equality for this method relies on the results of <paramref name="o1">o1</paramref>'s Equals(other) method (where 
	''' other refers to <paramref name="o2">o2</paramref>).</returns>
	Public Shared Operator =(ByVal o1 As PRMMicrogridSettings, ByVal o2 As PRMMicrogridSettings) As Boolean
		Return _
			DirectCast(o1, Entity) = DirectCast(o2, Entity) AndAlso o1._startContSets = o2._startContSets AndAlso
				o1._mgContSets = o2._mgContSets AndAlso o1._dieselRefuelStratSets = o2._dieselRefuelStratSets AndAlso
				o1._propaneRefuelStratSets = o2._propaneRefuelStratSets AndAlso o1._gtContSets = o2._gtContSets AndAlso
				CheckTankEquality(Of DieselTank)(o1._dFuelSettings, o2._dFuelSettings) AndAlso
				CheckTankEquality(Of PropaneTank)(o1._pFuelSettings, o2._pFuelSettings)
	End Operator

	''' <summary>
	''' Compares this object with another based on the details (see below).
	''' </summary>
	''' 
	''' <param name="o1">The first object to compare.</param>
	''' <param name="o2">The second object to compare.</param>
	''' 
	''' <returns>True if <paramref name="o1">o1</paramref> is NOT equal to <paramref name="o2">o2</paramref>.  The 
	''' definition of equality for this method relies on the results of <paramref name="o1">o1</paramref>'s Equals(other) 
	''' method (where other refers to <paramref name="o2">o2</paramref>).</returns>
	Public Shared Operator <>(ByVal o1 As PRMMicrogridSettings, ByVal o2 As PRMMicrogridSettings) As Boolean
		' Defined only as the negation of =, so the two operators cannot disagree.
		Return Not (o1 = o2)
	End Operator

#End Region 'Equality Comparers

#Region "Serialization"

	''' <summary>
	''' Serializes this object.
	''' </summary>
	''' 
	''' <param name="typeTag">A tag unique to the XML element containing this object.</param>
	''' <param name="into">Where to serialize this object into.</param>
	''' <param name="forAppVersion">The oldest version of the application this data will need to be compatible with.</param>
	''' <param name="errLog">Errors are logged to this log if not Nothing and not recieving a
	''' <see>ValidationError.IsIgnored</see> of true.</param>
	''' 
	''' <returns><paramref name="errLog"/> or the new log with errors if no log exists or recieves an error, 
	''' otherwise.</returns>
	Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, _
											   ByVal forAppVersion As Version,
										 Optional ByVal errLog As Log = Nothing) As Log
		errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

		If _startContSets IsNot Nothing Then into.AddChild(_startContSets, typeTag, _startContSets.GUID.ToString(), errLog)
		If _mgContSets IsNot Nothing Then into.AddChild(_mgContSets, typeTag, _mgContSets.GUID.ToString(), errLog)
		If _gtContSets IsNot Nothing Then into.AddChild(_gtContSets, typeTag, _gtContSets.GUID.ToString(), errLog)
		' Diesel must be written before propane. Deserialize tells the two refueling settings
		' apart only by their order, taking the first RefuelingStrategySettings as diesel.
		If _dieselRefuelStratSets IsNot Nothing Then into.AddChild(_dieselRefuelStratSets, typeTag, _dieselRefuelStratSets.GUID.ToString(), errLog)
		If _propaneRefuelStratSets IsNot Nothing Then into.AddChild(_propaneRefuelStratSets, typeTag, _propaneRefuelStratSets.GUID.ToString(), errLog)

		If Not IsNullOrEmpty(_dFuelSettings) OrElse Not IsNullOrEmpty(_pFuelSettings) Then
			' The tanks themselves cannot be stored here. Diesel and propane flags are
			' flattened into one map from tank UID to flag under a single tag. Deserialize
			' keeps only these UIDs until ResolveAllReferences(Site) maps them back to tanks.
			Dim UIDs As System.Collections.Generic.Dictionary(Of Guid, Boolean) = ExtractUIDs(_dFuelSettings)
			For Each kv As KeyValuePair(Of PropaneTank, Boolean) In _pFuelSettings
				UIDs.Add(If(kv.Key Is Nothing, Guid.Empty, kv.Key.GUID), kv.Value)
			Next
			into.AddObject(INF_FUEL_SET_TAG, UIDs)
		End If

		Return errLog
	End Function

	''' <summary>
	''' Deserializes this object from the given node.
	''' </summary>
	''' 
	''' <param name="typeTag">A tag unique to the XML element containing this object.</param>
	''' <param name="from">Where to serialize this object into.</param>
	''' <param name="forAppVersion">The oldest version of the application which last wrote this data.</param>
	''' <param name="errLog">Errors are logged to this log if not Nothing and not recieving a
	''' <see>ValidationError.IsIgnored</see> of true.</param>
	''' 
	''' <returns><paramref name="errLog"/> or the new log with errors if no log exists or recieves an error, 
	''' otherwise.</returns>
	Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, _
												 ByVal forAppVersion As Version,
										   Optional ByVal errLog As Log = Nothing) As Log
		errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

		' This runs after the base has loaded StringID. It falls back to the same name the
		' parameterless constructor gives.
		If (String.IsNullOrEmpty(StringID)) Then
			StringID = "Islanded Simulation Microgrid Settings"
			errLog.AddEntry(LogCategories.Warning, "The microgrid settings object for the islanded simulation loaded an empty name.  " & _
				   "It was changed to ""Islanded Simulation Microgrid Settings"".")
		End If

		' Only the first child of each type is kept, and any extra children are ignored. If
		' none is found, the field keeps the value it already had.
		Dim CCSets As New List(Of StartupControllerSettings)(1)
		Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, CCSets, False)
		If CCSets.Count > 0 Then _startContSets = CCSets(0)

		Dim mgContSets As New List(Of MicrogridControllerSettings)(1)
		Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, mgContSets, False)
		If mgContSets.Count > 0 Then _mgContSets = mgContSets(0)

		Dim gtSets As New List(Of GridTiedControllerSettings)(1)
		Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, gtSets, False)
		If gtSets.Count > 0 Then _gtContSets = gtSets(0)


		' Both refueling settings have the same type, so they come back in file order. The
		' first becomes diesel and the second becomes propane. If only one is found, it is
		' always taken as diesel.
		Dim rsSets As New List(Of RefuelingStrategySettings)(1)
		Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, rsSets, False)
		If rsSets.Count > 0 Then _dieselRefuelStratSets = rsSets(0)
		If rsSets.Count > 1 Then _propaneRefuelStratSets = rsSets(1)

		' This replaces any pending data from an earlier load. The tank references themselves
		' cannot be rebuilt until a Site is supplied to ResolveAllReferences.
		_resDat = New ResolveData()
		_resDat.FuelUseDat = ExtractObject(from,
										   INF_FUEL_SET_TAG,
										   New System.Collections.Generic.Dictionary(Of System.Guid, Boolean),
										   Nothing,
										   StringID, "")
		_resDat.MicrogridID = ExtractGuid(from, MG_ID_TAG, StringID)

		Return errLog
	End Function

#End Region 'Serialization

#Region "Resolve References"

	''' <summary>
	''' Resolves all references in objects within this one, using the site's 
	''' containered entities.  Does not affect contained entities.  See the type definition summary for details.
	''' </summary>
	'''
	''' <param name="usingSite">Used to help resolve the reference(s).</param>
	Public Overridable Overloads Sub ResolveAllReferences(ByVal usingSite As Site)
		' This calls the base parameterless version. This class's own parameterless override
		' always throws, so the call must stay on MyBase.
		MyBase.ResolveAllReferences()

		If _mgContSets IsNot Nothing Then _mgContSets.ResolveAllReferences()
		If _gtContSets IsNot Nothing Then _gtContSets.ResolveAllReferences()
		If _dieselRefuelStratSets IsNot Nothing Then _dieselRefuelStratSets.ResolveAllReferences()
		If _propaneRefuelStratSets IsNot Nothing Then _propaneRefuelStratSets.ResolveAllReferences()
		If _startContSets IsNot Nothing Then _startContSets.ResolveAllReferences()

		If _resDat IsNot Nothing Then
			' The set is sized to the number of pending keys, since it can never hold more
			' than that.
			Dim resolved As New HashSet(Of Guid)(_resDat.FuelUseDat.Count)

			' Each pending UID is looked up as a diesel tank in every microgrid of the site.
			' It is also looked up in each microgrid's design options.
			For Each dent In _resDat.FuelUseDat
				Dim dTank As DieselTank = FindDieselTank(usingSite, dent.Key)
				If dTank IsNot Nothing Then
					_dFuelSettings.Add(dTank, dent.Value)
					resolved.Add(dent.Key)
				End If
			Next

			' The same UIDs are scanned again, this time as propane tanks. A key that matched
			' as diesel is not skipped here.
			For Each pent In _resDat.FuelUseDat
				Dim pTank As PropaneTank = FindPropaneTank(usingSite, pent.Key)
				If pTank IsNot Nothing Then
					_pFuelSettings.Add(pTank, pent.Value)
					resolved.Add(pent.Key)
				End If
			Next

			'If all resolved, cause entire dict to be cleared.  Otherwise, remove ones that were resolved
			If resolved.Count = _resDat.FuelUseDat.Count Then
				_resDat.FuelUseDat.Clear()
			Else
				For Each uid In resolved
					_resDat.FuelUseDat.Remove(uid)
				Next
			End If

			' This reattaches this object to the loaded microgrid through ResetMicrogrid. Like
			' that method, it does not add this object to the microgrid.
			Dim rmg As Microgrid = FindMicrogrid(usingSite, _resDat.MicrogridID)
			If rmg IsNot Nothing Then
				ResetMicrogrid(rmg)
				' The ID is cleared so the check below treats the microgrid as resolved. The
				' setting is not re-applied on a later call either.
				_resDat.MicrogridID = Guid.Empty
			End If

			' The pending data is dropped only when no tank UID is left and the microgrid has
			' been found. Otherwise it is kept so that a later call can finish the job.
			If IsNullOrEmpty(_resDat.FuelUseDat) AndAlso _resDat.MicrogridID = Guid.Empty Then _resDat = Nothing
		End If
	End Sub

	''' <summary>
	''' Resolves all references in objects within this one, using the site's 
	''' containered entities.  Does not affect contained entities.  See the type definition summary for details.
	''' </summary>
	''' 
	''' <exception cref="ApplicationError">Always thrown as this version cannot be used for this settings type.</exception>
	Public Overloads Overrides Sub ResolveAllReferences()
		' Tank UIDs can only be mapped back to tanks by searching a site's microgrids, so this
		' overload always throws.
		Throw New ApplicationError("Resolving references of a PRMMicrogridSettings object must be done" & _
			" with a supplied Site object.  Please use the overload.")
	End Sub

	''' <summary>
	''' Checks this entity's references that are held externally to make sure references have been resolved, causing a 
	''' design error for those that are not.  Entities no longer referenced (due to objects referencing objects outside 
	''' of this one but are not themselves referenced) are ignored with a 
	''' <see cref="Serializable.ObjectNoLongerReferenced">recoverable validation error</see>.
	''' </summary>
	''' 
	''' <param name="errLog">Errors involved in resolving are logged to this log if not Nothing and not receiving a
	''' <see>ValidationError.IsIgnored</see> of true.</param>
	''' 
	''' <retuns><paramref name="errLog"/> or the new log with errors if no log exists or recieves an error, 
	''' otherwise.</retuns>
	Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
		errLog = MyBase.VerifyAllReferencesResolved(errLog)

		If _resDat Is Nothing Then
			Return errLog
		Else
			Return errLog
		End If
	End Function

	''' <summary>
	''' Finds a <see cref="DieselTank"/> within a site that has a given UID.
	''' </summary>
	''' 
	''' <param name="inSite">The <see cref="Site"/> in which to search.</param>
	''' <param name="withUID">The UID for which to search.</param>
	''' 
	''' <returns>The <see cref="DieselTank"/> found or Nothing if none was found.</returns>
	Private Function FindDieselTank(ByVal inSite As Site, ByVal withUID As Guid) As DieselTank
		For Each micro In inSite.Microgrids
			' The stored UID is mapped through each microgrid's own ResolveID. The ID compared
			' below can therefore differ from one microgrid to the next.
			Dim dTankUID As Guid = micro.ResolveID(withUID)
			' The search order is microgrids in site order, then a microgrid's own tanks, then
			' its design options' tanks. The first match wins.
			For Each tank In micro.DieselTanks
				If tank.GUID = dTankUID Then
					Return tank
				End If
			Next
			' Tanks that exist only in a design option can carry a setting too, so they are
			' searched as well.
			For Each dc In micro.DesignOptions
				For Each dcTank In dc.DieselTanks
					If dcTank.GUID = dTankUID Then
						Return dcTank
					End If
				Next
			Next
		Next

		Return Nothing
	End Function

	''' <summary>
	''' Finds a <see cref="PropaneTank"/> within a site that has a given UID.
	''' </summary>
	''' 
	''' <param name="inSite">The <see cref="Site"/> in which to search.</param>
	''' <param name="withUID">The UID for which to search.</param>
	''' 
	''' <returns>The <see cref="PropaneTank"/> found or Nothing if none was found.</returns>
	Private Function FindPropaneTank(ByVal inSite As Site, ByVal withUID As Guid) As PropaneTank
		For Each micro In inSite.Microgrids
			Dim pTankUID As Guid = micro.ResolveID(withUID)
			For Each tank In micro.PropaneTanks
				If tank.GUID = pTankUID Then
					Return tank
				End If
			Next
			' Same order as the diesel search: the microgrid's own tanks first, then its
			' design options' tanks.
			For Each dc In micro.DesignOptions
				For Each dcTank In dc.PropaneTanks
					If dcTank.GUID = pTankUID Then
						Return dcTank
					End If
				Next
			Next
		Next

		Return Nothing
	End Function

	''' <summary>
	''' Finds a <see cref="Microgrid"/> within a site that has a given UID.
	''' </summary>
	''' 
	''' <param name="inSite">The <see cref="Site"/> in which to search.</param>
	''' <param name="withUID">The UID for which to search.</param>
	''' 
	''' <returns>The <see cref="Microgrid"/> found or Nothing if none was found.</returns>
	Private Function FindMicrogrid(ByVal inSite As Site, ByVal withUID As Guid) As Microgrid
		For Each micro In inSite.Microgrids
			' The ID is mapped by the site, not by each microgrid as in the tank searches.
			Dim mgUID As Guid = inSite.ResolveID(withUID)
			If micro.GUID = mgUID Then Return micro
		Next

		Return Nothing
	End Function

#End Region 'Resolve References

#Region "Misc Implementations"

	''' <summary>
	''' Sets the microgrid of this object to the one given.  Does not add this object to the given microgrid.  Should only
	''' be called directly by <paramref name="toMG"/>.
	''' </summary>
	''' 
	''' <param name="toMG">The microgrid to which to set this one.</param>
	Protected Friend Overloads Sub ResetMicrogrid(ByVal toMG As Microgrid)
		' This sets only the owner references. Event handlers are not touched, and mySite
		' becomes Nothing when toMG is Nothing.
		myMicrogrid = toMG
		mySite = myMicrogrid?.Site
	End Sub

	''' <summary>
	''' Adds event handlers to a microgrid.
	''' </summary>
	''' 
	''' <param name="mg">The microgrid to which to add event handlers.</param>
	Protected Overridable Sub AddMicrogridHandlers(ByVal mg As Microgrid)
		If mg IsNot Nothing Then
			AddHandler mg.AddedDieselTank, AddressOf microgrid_AddedDieselTank
			AddHandler mg.AddedPropaneTank, AddressOf microgrid_AddedPropaneTank
			AddHandler mg.RemovedDieselTank, AddressOf microgrid_RemovedDieselTank
			AddHandler mg.RemovedPropaneTank, AddressOf microgrid_RemovedPropaneTank
		End If
	End Sub

	''' <summary>
	''' Removes event handlers from a microgrid.
	''' </summary>
	''' 
	''' <param name="mg">The microgrid fromw hich to remove event handlers.</param>
	Protected Overridable Sub RemoveMicrogridHandlers(ByVal mg As Microgrid)
		If mg IsNot Nothing Then
			RemoveHandler mg.AddedDieselTank, AddressOf microgrid_AddedDieselTank
			RemoveHandler mg.AddedPropaneTank, AddressOf microgrid_AddedPropaneTank
			RemoveHandler mg.RemovedDieselTank, AddressOf microgrid_RemovedDieselTank
			RemoveHandler mg.RemovedPropaneTank, AddressOf microgrid_RemovedPropaneTank
		End If
	End Sub

	''' <summary>
	''' Checks that all items in a dictionary are equal to those in another, given both dictionaries are mapped by UIDs.
	''' </summary>
	''' 
	''' <param name="o1">The first dictionary for which to test equality.</param>
	''' <param name="o2">The second dictionary for which to test equality.</param>
	''' 
	''' <typeparam name="ItemT">The type of item being stored in the dictionaries</typeparam>
	''' 
	''' <returns>True if <paramref name="o1"/> is equal to <paramref name="o2"/>, false, otherwise.  Two dictionaries are
	''' deemed equal if they matchup items by their UID's and have the same value for each item.</returns>
	Private Shared Function CheckTankEquality(Of ItemT As IEntity)(ByVal o1 As UIDDictionary(Of ItemT, Boolean),
													   ByVal o2 As UIDDictionary(Of ItemT, Boolean)) As Boolean
		'Check that all items in the first exist in the second with the same value
		For Each ent As KeyValuePair(Of ItemT, Boolean) In o1
			' Every entry of o1 is searched for among all entries of o2, so the cost grows
			' with the product of the two sizes. Only entries of o1 are looked up. An entry
			' present only in o2 does not change the result.
			Dim found As Boolean = False
			For Each other As KeyValuePair(Of ItemT, Boolean) In o2
				'Compare items at the same index
				If Object.Equals(ent.Key, other.Key) Then
					'Found the corresponding item... check if they are equal
					If ent.Value <> other.Value Then Return False Else found = True
					Exit For
				End If
			Next

			'If no corresponding item was found, they are not equal
			If Not found Then
				Return False
			End If
		Next

		Return True
	End Function

	''' <summary>
	''' Checks that all items in a dictionary are equal to those in another, given both dictionaries are mapped by UIDs.
	''' </summary>
	''' 
	''' <param name="o1">The first dictionary for which to test equality.</param>
	''' <param name="o2">The second dictionary for which to test equality.</param>
	''' 
	''' <typeparam name="ItemT">The type of item being stored in the dictionaries</typeparam>
	''' 
	''' <returns>True if <paramref name="o1"/> is equal to <paramref name="o2"/>, false, otherwise.  Two dictionaries are
	''' deemed equal if they matchup items by their UID's and have the same value for each item.</returns>
	Private Shared Function CheckTankEquality(Of ItemT As IEntity)(ByVal o1 As UIDDictionary(Of ItemT, Boolean),
													   ByVal o2 As UIDDictionary(Of ItemT, Boolean),
													  ByVal idMap As GUIDMapManager) As Boolean
		'Check that all items in the first exist in the second with the same value
		For Each ent As KeyValuePair(Of ItemT, Boolean) In o1
			Dim found As Boolean = False
			For Each other As KeyValuePair(Of ItemT, Boolean) In o2
				'Compare items at the same index
				If ent.Key.Equals(other.Key, idMap) Then
					'Found the corresponding item... check if they are equal
					If ent.Value <> other.Value Then Return False Else found = True
					Exit For
				End If
			Next

			'If no corresponding item was found, they are not equal
			If Not found Then
				Return False
			End If
		Next

		Return True
	End Function

	''' <summary>
	''' Checks that all items in a dictionary are equal to those in another, given both dictionaries are mapped by UIDs.
	''' </summary>
	''' 
	''' <param name="o1">The first dictionary for which to test equality.</param>
	''' <param name="o2">The second dictionary for which to test equality.</param>
	''' 
	''' <typeparam name="ItemT">The type of item being stored in the dictionaries</typeparam>
	''' 
	''' <returns>True if <paramref name="o1"/> is equal to <paramref name="o2"/>, false, otherwise.  Two dictionaries are
	''' deemed equal if they matchup items by their UID's and have the same value for each item.</returns>
	Private Shared Function CheckTankNonGUIDEquality(Of ItemT As IEntity)(ByVal o1 As UIDDictionary(Of ItemT, Boolean),
													   ByVal o2 As UIDDictionary(Of ItemT, Boolean)) As Boolean
		'Check that all items in the first exist in the second with the same value
		For Each ent As KeyValuePair(Of ItemT, Boolean) In o1
			Dim found As Boolean = False
			For Each other As KeyValuePair(Of ItemT, Boolean) In o2
				'Compare items at the same index
				If ent.Key.NonGUIDEquals(other.Key) Then
					'Found the corresponding item... check if they are equal
					If ent.Value <> other.Value Then Return False Else found = True
					Exit For
				End If
			Next

			'If no corresponding item was found, they are not equal
			If Not found Then
				Return False
			End If
		Next

		Return True
	End Function

	''' <summary>
	''' Handles the <see cref="Microgrid.AddedDieselTank"/> event.
	''' </summary>
	''' 
	''' <param name="sender">The object raising the event (the microgrid).</param>
	''' <param name="args">Describes the event.</param>
	Private Sub microgrid_AddedDieselTank(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of DieselTank))
		' A newly added tank gets an explicit False through the undoable setter. Its events
		' still fire, so a handler can cancel it. The entry is also recorded in the add
		' operation's own undo pack.
		UseInfiniteDieselFuel(args.Item, args.UndoPack) = False
	End Sub

	''' <summary>
	''' Handles the <see cref="Microgrid.RemovedDieselTank"/> event.
	''' </summary>
	''' 
	''' <param name="sender">The object raising the event (the microgrid).</param>
	''' <param name="args">Describes the event.</param>
	Private Sub microgrid_RemovedDieselTank(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of DieselTank))
		Dim value As Boolean = False
		' Removing a tank with no entry does nothing and records no undo.
		If _dFuelSettings.TryGetValue(args.Item, value) Then
			'Only remove if it exists

			_dFuelSettings.Remove(args.Item)
			' Undoing the removal re-adds the tank with the value it had before it was
			' removed.
			args.UndoPack.Add(New UndoableDictionaryRemove(Of DieselTank, Boolean)(_dFuelSettings, args.Item, value, _
				"Remove fuel simulation record for " & args.Item.GetTypeAndIDString() & "."))
		End If
	End Sub

	''' <summary>
	''' Handles the <see cref="Microgrid.AddedPropaneTank"/> event.
	''' </summary>
	''' 
	''' <param name="sender">The object raising the event (the microgrid).</param>
	''' <param name="args">Describes the event.</param>
	Private Sub microgrid_AddedPropaneTank(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of PropaneTank))
		UseInfinitePropane(args.Item, args.UndoPack) = False
	End Sub

	''' <summary>
	''' Handles the <see cref="Microgrid.RemovedPropaneTank"/> event.
	''' </summary>
	''' 
	''' <param name="sender">The object raising the event (the microgrid).</param>
	''' <param name="args">Describes the event.</param>
	Private Sub microgrid_RemovedPropaneTank(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of PropaneTank))
		Dim value As Boolean = False
		' As for diesel, only an existing entry is removed and recorded for undo.
		If _pFuelSettings.TryGetValue(args.Item, value) Then
			'Only remove if it exists

			_pFuelSettings.Remove(args.Item)
			args.UndoPack.Add(New UndoableDictionaryRemove(Of PropaneTank, Boolean)(_pFuelSettings, args.Item, value, _
				"Remove fuel simulation record for " & args.Item.GetTypeAndIDString() & "."))
		End If
	End Sub

#End Region 'Misc Implementations

#End Region 'Methods

#Region "Constructors"

	''' <summary>
	''' Sets up the log entries of this type.
	''' </summary>
	Shared Sub New()
		' The string array describes the two message arguments in order: the tank first, then
		' its microgrid.
		LOGENTMGR.Prototype(ERRS.INF_FUEL_ON_VARIBLE_TANK) = MakePrototype(LogCategories.Warning,
			"{0} of {1} is set for infinite fuel use in the islanded simulator but is a decision variable for which multiple capacities are possible.",
			"When set for infinite fuel, the optimizer will be unable to distinguish between the effectiveness of any two tanks based on their sizes.  Other factors such as cost and volume will be the solvers only means of preferring 1 tank over another.",
			New String() {"The type and name of this fuel tank.", "The type and name of the microgrid owner of this fuel tank."})
		' The entry manager is tied to this type once the prototype is in place.
		LOGENTMGR.AssertEntityType(GetType(PRMMicrogridSettings))
	End Sub

	''' <summary>
	''' Default constructor.
	''' </summary>
	Public Sub New()
		' This default name is the same one Deserialize falls back to when it loads an empty
		' name.
		Me.New(Nothing, "Islanded Simulation Microgrid Settings")
	End Sub

	''' <summary>
	''' Initializes properties of this settings object to default values.
	''' </summary>
	''' 
	''' <param name="forMG">The microgrid of ths settings object.  Can only be null or created with this constructor.
	''' </param>
	Public Sub New(ByVal forMG As Microgrid)
		Me.New(forMG, "Islanded Simulation Microgrid Settings")
	End Sub

	''' <summary>
	''' Initializes properties of this settings object to default values.
	''' </summary>
	''' 
	''' <param name="forMG">The microgrid of ths settings object.  Can only be null or created with this constructor.
	''' </param>
	''' <param name="name">The name of this settings object.</param>
	Public Sub New(ByVal forMG As Microgrid, ByVal name As String)
		MyBase.New(forMG, name, True, True)

		' Every settings object starts as a fresh default rather than Nothing.
		_startContSets = New StartupControllerSettings()
		_mgContSets = New MicrogridControllerSettings()
		_dieselRefuelStratSets = New RefuelingStrategySettings()
		_propaneRefuelStratSets = New RefuelingStrategySettings()
		_gtContSets = New GridTiedControllerSettings()

		_dFuelSettings = New UIDDictionary(Of DieselTank, Boolean)(10)
		_pFuelSettings = New UIDDictionary(Of PropaneTank, Boolean)(10)
	End Sub

	''' <summary>
	''' Creates a copy of the given object.  All copied references point to the same as the copied object.
	''' </summary>
	'''
	''' <param name="copy">Provides the data to copy.</param>
	''' <param name="forMG">The microgrid the clone will belong to.</param>
	''' <param name="copyUID">Indicates the UID should be copied.  True to copy it.  False to give the copy a new UID.</param>
	Public Sub New(ByVal copy As PRMMicrogridSettings, ByVal forMG As Microgrid, _
				   Optional ByVal copyUID As Boolean = False)
		MyBase.New(copy, forMG, copyUID)

		_startContSets = New StartupControllerSettings()
		_mgContSets = New MicrogridControllerSettings()
		_dieselRefuelStratSets = New RefuelingStrategySettings()
		_propaneRefuelStratSets = New RefuelingStrategySettings()
		_gtContSets = New GridTiedControllerSettings()

		_dFuelSettings = New UIDDictionary(Of DieselTank, Boolean)(10)
		_pFuelSettings = New UIDDictionary(Of PropaneTank, Boolean)(10)

		_startContSets = copy._startContSets.Clone(copyUID)
		_mgContSets = copy._mgContSets.Clone(copyUID)
		_gtContSets = copy._gtContSets.Clone(copyUID)
		_dieselRefuelStratSets = copy._dieselRefuelStratSets.Clone(copyUID)
		_propaneRefuelStratSets = copy._propaneRefuelStratSets.Clone(copyUID)

		' Tank settings are not copied as tank references. They become pending tank UIDs plus
		' a pending microgrid ID, so a copy made for another microgrid can later map them to
		' that microgrid's own tanks. Until ResolveAllReferences(Site) runs, the copy reads
		' False for every tank.
		_resDat = New ResolveData() With {.FuelUseDat = New Common.Collections.Dictionary(Of Guid, Boolean)(copy._dFuelSettings.Count),
			  .MicrogridID = If(forMG Is Nothing, Guid.Empty, forMG.GUID)}
		' Diesel and propane UIDs go into the one pending map, keyed only by tank GUID.
		' ResolveAllReferences(Site) then tries every key both as a diesel tank and as a
		' propane tank.
		For Each ent As KeyValuePair(Of DieselTank, Boolean) In copy._dFuelSettings
			_resDat.FuelUseDat.Add(ent.Key.GUID, ent.Value)
		Next
		For Each ent As KeyValuePair(Of PropaneTank, Boolean) In copy._pFuelSettings
			_resDat.FuelUseDat.Add(ent.Key.GUID, ent.Value)
		Next
	End Sub

	''' <summary>
	''' Creates a copy of the given object.  All copied references point to the same as the copied object.
	''' </summary>
	'''
	''' <param name="copy">Provides the data to copy.</param>
	''' <param name="copyUID">Indicates the UID should be copied.  True to copy it.  False to give the copy a new UID.</param>
	Public Sub New(ByVal copy As PRMMicrogridSettings,
				   Optional ByVal copyUID As Boolean = False)
		' The copy targets the source's own microgrid, so its pending microgrid ID is that
		' microgrid's GUID.
		Me.New(copy, copy.Microgrid, copyUID)
	End Sub

#End Region 'Constructors

#Region "Classes"

	''' <summary>
	''' Holds data used to resolve references.
	''' </summary>
	Private Class ResolveData

		''' <summary>
		''' Holds the data to resolve the fuel use setting.
		''' </summary>
		Public Property FuelUseDat As System.Collections.Generic.IDictionary(Of Guid, Boolean)

		''' <summary>
		''' Holds the id of the grid in which to place this entity
		''' </summary>
		Public Property MicrogridID As Guid
	End Class

#End Region 'Classes

End Class 'PRMMicrogridSettings
