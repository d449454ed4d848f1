' Keeps a suboption's selected flag and its per-date usability and implementability probabilities,
' and routes every change through undo packs and change events. Both probability maps are sparse:
' a date with no entry reads as 1, and setting a date back to 1 removes its entry. The plain
' setters only build an undo pack and pass it to the pack-taking overloads, which do the work. For
' usability, that work is a cancellable changing event, the dictionary update, an undo record and
' a changed event. Check and Test methods add validation entries to a log instead of throwing.
Option Strict On
Option Explicit On

Imports RENDAVANClasses.XMLFuncs

Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Common.Time
Imports Common.Serialization
Imports Common.Serialization.UtilFuncs

Partial Public MustInherit Class TechnologySuboption
	Inherits Entity
	Implements IIsPresentInSolution, IOwned

	'*****************************************************************************************
	'* EVENTS
	'*****************************************************************************************

	Public Event RemoveConstraintEffectsCanceled As _
		Common.Events.UtilFuncs.EventHandler(Of TechnologySuboption, SingleValueCancelEventArgs(Of Constraint))

	''' <summary>
	''' This class does not raise these four events itself; the undoable IsSelected setter passes
	''' them to the undo manager.
	''' </summary>
	Public Event ChangingIsSelected As Common.Events.UtilFuncs.EventHandler(Of TechnologySuboption, ModifyingValueEventArgs(Of Boolean))
	Public Event AfterChangingIsSelected As Common.Events.UtilFuncs.EventHandler(Of TechnologySuboption, ModifyingValueEventArgs(Of Boolean))
	Public Event ChangedIsSelected As Common.Events.UtilFuncs.EventHandler(Of TechnologySuboption, ModifiedValueWithUndoEventArgs(Of Boolean))
	Public Event ChangeIsSelectedCanceled As Common.Events.UtilFuncs.EventHandler(Of TechnologySuboption, ModifyValueCanceledEventArgs(Of Boolean))

	'*****************************************************************************************
	'* SCOPING PROPERTIES
	'*****************************************************************************************

	Protected WithEvents myOption As TechnologyOption

	''' <summary>
	''' CheckUsabilityProbabilities reads this provider's Duration to choose its message when no
	''' date is usable.
	''' </summary>
	Protected WithEvents myInnerTimeProvider As ITimeframeProvider

	Protected WithEvents myOuterTimeProvider As ITimeframeProvider

	'*****************************************************************************************
	'* LOGGING
	'*****************************************************************************************

	Public Overrides ReadOnly Property TypeName() As String
		Get
			Return Common.Util.UtilFuncs.GetTypeName(Of TechnologySuboption)(Me, "Name")
		End Get
	End Property

	''' <summary>
	''' The base entity's prototypes are added first, and this class's own prototypes are appended
	''' after them.
	''' </summary>
	Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
		MyBase.GetEntryPrototypes(into)

		into.AddRange(LOGENTMGR.AllPrototypes)
	End Sub

	''' <summary>
	''' Entity's entries and this class's entries go into the same registry; this Shared member
	''' hides the base one rather than overriding it.
	''' </summary>
	Public Overloads Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
		Entity.RegisterAllLogEntries(Of String)(reg)
		LOGENTMGR.RegisterAllEntries(Of String)(reg)
	End Sub

	'*****************************************************************************************
	'* STRINGID AND NAME
	'*****************************************************************************************

	Public Overrides ReadOnly Property ForbiddenStringIDChars() As Char()
		Get
			Return FORBIDDEND_SID_CHARS
		End Get
	End Property

	'*****************************************************************************************
	'* TIME OFFSETS OF SUBOPTIONS
	'*****************************************************************************************

	Public ReadOnly Property InnerTimeProvider() As ITimeframeProvider
		Get
			Return myInnerTimeProvider
		End Get
	End Property

	Public ReadOnly Property OuterTimeProvider() As ITimeframeProvider
		Get
			Return myOuterTimeProvider
		End Get
	End Property

	'*****************************************************************************************
	'* OVERRIDES / SHADOWS
	'*****************************************************************************************

	Public Overrides Overloads Function GetTypeAndIDString() As String
		' Without arguments the option is included, giving text of the form "<suboption> of
		' <option>".
		Return Me.GetTypeAndIDString(True)
	End Function

	Public Overrides Overloads Function GetTypeAndIDString(ByVal format As String) As String
		Return Me.GetTypeAndIDString(True, format)
	End Function

	''' <summary>
	''' When withOption is True, [Option] is dereferenced, so the suboption must already belong to
	''' an option.
	''' </summary>
	Public Overridable Overloads Function GetTypeAndIDString(ByVal withOption As Boolean, ByVal format As String) As String
		Dim mine = MyBase.GetTypeAndIDString(format)
		If Not withOption Then Return mine
		Return mine & " of " & [Option].GetTypeAndIDString(format)
	End Function

	Public Overridable Overloads Function GetTypeAndIDString(ByVal withOption As Boolean) As String
		Dim mine = MyBase.GetTypeAndIDString()
		If Not withOption Then Return mine
		Return mine & " of " & [Option].GetTypeAndIDString()
	End Function

	'*****************************************************************************************
	'* IOWNED IMPLEMENTATION
	'*****************************************************************************************

	Public ReadOnly Property [Owner]() As Common.Entities.IEntity _
		Implements IOwned.Owner
		Get
			' The owner is the option that contains this suboption, so ownership follows the
			' option scoping field.
			Return [Option]
		End Get
	End Property

	'*****************************************************************************************
	'* IS SELECTED
	'*****************************************************************************************

	Public Overloads Property IsSelected() As Boolean
		Get
			Return _selected
		End Get
		Set(ByVal value As Boolean)
			' Returning early on an unchanged value means no undo pack is built and no events
			' fire.
			If value = IsSelected Then Return

			'We always want to perform this change as an undoable action, but we are not necessarily using
			'      the methods that get the undo object passed to them as a parameter (instead of creating
			'      one and returning it). Hence, instead of having one "main" method that provides the
			'      required functionalities and having "backend" one that the main one call (as we discussed),
			'      we have one "backend" method called by many methods which in turn are called from other
			'      places, and which all provides the required functionalities
			Me.IsSelected(Common.Entities.UtilFuncs.BuildChangeUndoPack(Of Boolean)("selected status", Me, IsSelected, value, _
				ICompoundUndoable.BehaviorType.Sequential)) = value
		End Set
	End Property
	''' <summary>
	''' Pass-through to the undo manager with the current value, the new value, the ResetIsSelected
	''' callback, the four IsSelected events, the property-changed raiser and the caller's undo
	''' pack, so the change joins an undo pack the caller already holds.
	''' </summary>
	Public Overloads WriteOnly Property IsSelected(ByVal undos As IUndoPack) As Boolean
		Set(ByVal value As Boolean)
			' This overload can be called directly, so it repeats the no-op check instead of
			' relying on the plain setter.
			If value = IsSelected Then Return

			MyBase.UndoManager.ExecuteUndoablePropertyChange(Of TechnologySuboption, Boolean)( _
							Me, StringID, "IsSelected", _
															_selected, value, _
															Sub(v As Boolean) Me.ResetIsSelected(v), _
															ChangingIsSelectedEvent, AfterChangingIsSelectedEvent, ChangedIsSelectedEvent, ChangeIsSelectedCanceledEvent, _
															Sub(s As String) MyBase.RaisePropertyChanged(s), _
															SELECTED_PROP, "Is selected", String.Empty, _
															undos, Nothing, True)
		End Set
	End Property

	''' <summary>
	''' Validates the current value through TestIsSelected, so a subclass only needs to override
	''' TestIsSelected to change both checks.
	''' </summary>
	Public Overridable Function CheckIsSelected(Optional ByVal errLog As Log = Nothing) As Log
		Return Me.TestIsSelected(IsSelected, errLog)
	End Function

	''' <summary>
	''' The base version accepts either value and adds no entries.
	''' </summary>
	Public Overridable Function TestIsSelected(ByVal potential As Boolean, Optional ByVal errLog As Log = Nothing) As Log
		Return Common.Logging.UtilFuncs.ValidateLog(errLog)
	End Function

	''' <summary>
	''' Two suboptions count as the same technology when they are the same instance or GUID, when
	''' one is the other's parent, or when both parents share a GUID. For example, two children of
	''' one parent P give True on the last check; two distinct parentless suboptions give False.
	''' </summary>
	Public Overridable Function IsSameTechnology(ByVal other As TechnologySuboption) As Boolean
		If Me Is other OrElse Me.GUIDEquals(other) Then Return True

		Dim myParent As TechnologySuboption = Me.ParentSuboption
		Dim otherParent As TechnologySuboption = other.ParentSuboption
		If myParent Is Nothing AndAlso otherParent Is Nothing Then Return False
		If myParent IsNot Nothing AndAlso myParent.GUIDEquals(other) Then Return True
		If otherParent IsNot Nothing AndAlso (otherParent Is Me OrElse otherParent.GUIDEquals(Me)) Then Return True
		If myParent IsNot Nothing AndAlso otherParent IsNot Nothing Then Return myParent.GUIDEquals(otherParent)
		Return False
	End Function

	'*****************************************************************************************
	'* USABILITY PROBABILITY
	'*****************************************************************************************
	Public Property UsabilityProbability(ByVal atDate As DateTime) As Double
		Get
			Me.TestDateValue(atDate)
			Dim res As Double = 0
			' A missing date means fully usable, so an empty dictionary makes every date read 1.
			If Not _useProbs.TryGetValue(atDate, res) Then
				Return 1
			End If
			Return res
		End Get
		Set(ByVal newProb As Double)
			If newProb = UsabilityProbability(atDate) Then Return

			' The description captures the old value before the change, for example "from 1 to
			' 0.5".
			Dim undos As New UndoPack("Change usability probability for " & Me.GetTypeAndIDString(True) & " at date " & _
							   atDate.ToShortDateString() & " from " & UsabilityProbability(atDate) & " to " & newProb)
			Me.UsabilityProbability(atDate, undos) = newProb
		End Set
	End Property

	Public WriteOnly Property UsabilityProbability(ByVal atDate As DateTime, ByVal undos As IUndoPack) As Double
		Set(ByVal newProb As Double)
			' The old value is read through the getter, so a date with no entry compares as 1, and
			' the date is validated there before anything else.
			Dim oldProb As Double = UsabilityProbability(atDate)

			If newProb = oldProb Then Return

			Me.TestDateValue(atDate)

			'Notify of potential change
			If Not ChangingUsabilityProbabilityEvent Is Nothing Then
				'Ask the others if we can change
				Dim args As New ModifyingDependentValueEventArgs(Of DateTime, Double)( _
													oldProb, newProb, atDate, _
												"Changing of the probability of usability of " & Me.GetTypeAndIDString(True) & _
													" at date " & atDate.ToShortDateString(), False)
				RaiseEvent ChangingUsabilityProbability(Me, args)
				' A veto raises the canceled event and returns before the dictionary is touched,
				' so nothing is added to the undo pack.
				If args.Cancel Then
					RaiseEvent ChangeUsabilityProbabilityCanceled(Me, _
							New ModifyDependentValueCanceledEventArgs(Of DateTime, Double)(args))
					Return
				End If

			End If

			'Do it
			Try
				' Storing 1 removes the key, so the dictionary holds only dates whose value is not
				' 1; CheckUsabilityProbabilities relies on its Count for that reason.
				If newProb = 1 Then
					_useProbs.Remove(atDate)
				Else
					_useProbs(atDate) = newProb
				End If

				' The undo record carries the date as a dependent key, so undoing restores the
				' value for that date only.
				undos.Add( _
					New Common.Undoing.UndoablePropertyChange(Me, USABLE_PROB_PROP, oldProb, newProb, atDate))

				'Notify of change
				RaiseEvent ChangedUsabilityProbability(Me, New ModifiedDependentValueWithUndoEventArgs(Of DateTime, Double)( _
					  oldProb, newProb, atDate, undos))
			Catch z As Exception
				' Failures are not rethrown. Canceled-event arguments are built only when a
				' handler exists, carrying the exception's full message as an Error reason, and
				' the property-changed notification is then skipped.
				If Not ChangeUsabilityProbabilityCanceledEvent Is Nothing Then
					Dim cancArgs As New ModifyingDependentValueEventArgs(Of DateTime, Double)( _
													oldProb, newProb, atDate, _
													"Changing of the probability of usability of " & Me.GetTypeAndIDString(True) & _
													" at date " & atDate.ToShortDateString(), False)
					cancArgs.CancelWithReason(Common.Exceptions.UtilFuncs.ExtractFullMessage(z, True, False), LogCategories.Error)
					RaiseEvent ChangeUsabilityProbabilityCanceled(Me, _
							New ModifyDependentValueCanceledEventArgs(Of DateTime, Double)(cancArgs))
				End If
				Return
			End Try

			' Reached only after a successful change.
			MyBase.RaisePropertyChanged("UsabilityProbability")
		End Set
	End Property

	Public Overridable Function CheckUsabilityProbabilities(Optional ByVal errLog As Log = Nothing) As Log
		Common.Logging.UtilFuncs.ValidateLog(errLog)

		' No stored entries means every date reads 1, so there is nothing to report.
		If _useProbs.Count = 0 Then Return errLog

		Dim foundPositive As Boolean = False
		For Each probPair In _useProbs
			Dim prob As Double = probPair.Value

			' Each out-of-range date adds its own error entry, so two bad dates give two entries.
			If prob < 0 OrElse prob > 1 Then LOGENTMGR.AddEntryIf(LogCategories.Error, errLog, _
				  TMODriver.LogEntryRegistry, _
				  "usability", Me.GetTypeAndIDString(True), probPair.Key.ToShortDateString())

			If prob > 0 Then
				foundPositive = True
			End If
		Next


		If Not foundPositive Then 'Found no positive probability, need to check whether definition of custom usability is fine
			' No stored value was positive, but dates without an entry read as 1. So usability
			' is still possible whenever fewer dates are stored than the suboption has
			' intervals. For example, with 4 intervals and 3 stored zeros, one interval keeps
			' probability 1.
			foundPositive = (_useProbs.Count < Me.NumTimeIntervals)
		End If

		' Zero inner duration gets its own message so the cause is not reported as zero
		' probabilities. A baseline suboption logs an Error, and any other suboption logs a
		' Warning.
		If Not foundPositive Then 'Found no positive probability, is really an error
			Dim mess As String
			If Me.myInnerTimeProvider.Duration.InPrimaryUnits() = 0 Then
				mess = "The modeling duration is 0."
			Else
				mess = "All usability probabilities are 0."
			End If
			LOGENTMGR.AddEntryIf(If(Me.IsBaselineSuboption, LogCategories.Error, LogCategories.Warning), _
			  errLog, TMODriver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString(True)), mess)
		End If

		Return errLog
	End Function

	''' <summary>
	''' Checks a candidate value before it is set. Only the 0 to 1 range is tested here; whether any
	''' date stays usable is left to CheckUsabilityProbabilities.
	''' </summary>
	Public Overridable Function TestUsabilityProbability( _
			  ByVal d As DateTime, ByVal prob As Double, Optional ByVal errLog As Log = Nothing) As Log
		Common.Logging.UtilFuncs.ValidateLog(errLog)

		'Check that the usability value is good
		If prob < 0 OrElse prob > 1 Then LOGENTMGR.AddEntryIf(LogCategories.Error, errLog, _
			  TMODriver.LogEntryRegistry, _
				 "usability", Me.GetTypeAndIDString(), d.ToShortDateString())

		Return errLog
	End Function

	''' <summary>
	''' A read-only view of the stored entries only, so dates reading the default 1 do not appear in
	''' it.
	''' </summary>
	Public ReadOnly Property CustomUsabilityProbabilities() As Common.Collections.IReadOnlyDictionary(Of DateTime, Double)
		Get
			Return _useProbs
		End Get
	End Property

	'*****************************************************************************************
	'* IMPLEMENTABILITY PROBABILITY
	'*****************************************************************************************

	Public Property ImplementabilityProbability(ByVal atDate As DateTime) As Double
		Get
			Me.TestDateValue(atDate)
			Dim res As Double = 0
			' Like usability, a date without an entry reads as fully implementable.
			If Not _implProbs.TryGetValue(atDate, res) Then
				Return 1
			End If
			Return res
		End Get
		Set(ByVal newProb As Double)
			' A value equal to the current one, including 1 on a date with no entry, returns
			' before any undo pack is created.
			If newProb = Me.ImplementabilityProbability(atDate) Then Return

			Dim undos As New UndoPack("Change implementability probability for " & Me.GetTypeAndIDString(True) & " at date " & _
					  atDate.ToShortDateString() & " from " & Me.ImplementabilityProbability(atDate) & " to " & newProb)
			' The work happens in the pack-taking overload, with a pack described by the old and
			' new values.
			Me.ImplementabilityProbability(atDate, undos) = newProb
		End Set
	End Property
End Class
