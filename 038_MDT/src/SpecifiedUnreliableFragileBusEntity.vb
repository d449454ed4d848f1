' Adds to a microgrid entity a single assigned bus, and keeps that assignment consistent through
' editing, saving and loading, and validation. Reassigning the bus runs through the undo manager
' with changing, changed and cancel events. A handler on the changed event then moves the entity
' into the new bus's microgrid. Loading is two-phase: Deserialize only records the saved bus GUID,
' and ResolveAllReferences later finds the bus object by that GUID. The checks tie the
' verification log to the bus and report a missing bus or bad path connectivity through entry
' prototypes registered in the shared constructor.
Imports Common
Imports Common.Data
Imports Common.Logging
Imports Common.Util
Imports Common.Exceptions
Imports Common.Structures
Imports Common.Serialization
Imports Common.Identification
Imports Common.Undoing
Imports Common.Reporting
Imports Common.DataManagement
Imports Common.Databinding
Imports System.Reflection

Partial Public MustInherit Class SpecifiedUnreliableFragileBusEntity(Of SpecT As Specification)
	Inherits SpecifiedUnreliableFragileMicrogridEntity(Of SpecT)
	Implements IBusEntity

#Region "Property: Bus"

#Region "Events"
	Public Event ChangingBus As Common.Events.UtilFuncs.EventHandler(Of IBusEntity, Common.Events.ModifyingValueEventArgs(Of Bus)) Implements MDT.IBusEntity.ChangingBus
	Public Event AfterChangingBus As Common.Events.UtilFuncs.EventHandler(Of IBusEntity, Common.Events.ModifyingValueEventArgs(Of Bus)) Implements MDT.IBusEntity.AfterChangingBus
	Public Event ChangedBus As Common.Events.UtilFuncs.EventHandler(Of IBusEntity, Common.Events.ModifiedValueWithUndoEventArgs(Of Bus)) Implements MDT.IBusEntity.ChangedBus
	Public Event ChangeBusCanceled As Common.Events.UtilFuncs.EventHandler(Of IBusEntity, Common.Events.ModifyValueCanceledEventArgs(Of Bus)) Implements MDT.IBusEntity.ChangeBusCanceled
#End Region

	''' <summary>
	''' Shared per closed generic type, so each SpecT gets its own manager, filled once by the
	''' shared constructor.
	''' </summary>
	Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(SpecifiedUnreliableFragileBusEntity(Of SpecT)), False)

	''' <summary>
	''' Same key for writing and reading the bus GUID, so Serialize and Deserialize must agree on
	''' it.
	''' </summary>
	Private Const BUS_ID_TAG As String = "BusID"
	
#Region "Specification-related"

	''' <summary>
	''' Type.EmptyTypes selects the parameterless Bus property, not the indexed undo overload; its
	''' name is reused as the undo and property-changed key.
	''' </summary>
	Private Shared ReadOnly BUS_PROP As System.Reflection.PropertyInfo = GetType(SpecifiedUnreliableFragileBusEntity(Of SpecT)).GetProperty("Bus", Type.EmptyTypes)

	''' <summary>
	''' WithEvents lets derived classes handle this bus's events; assigning the field directly
	''' bypasses undo and the ChangedBus handler.
	''' </summary>
	Protected WithEvents myBus As Bus

	Public Property Bus As Bus Implements IBusEntity.Bus
		Get
			Return Me.myBus
		End Get
		Set(b As Bus)
			' Plain assignment goes through the undoable overload with a fresh, unnamed pack, so
			' every assignment is recorded and raises the events.
			Me.Bus(New UndoPack("")) = b
		End Set
	End Property

	Public WriteOnly Property Bus(ByVal undos As IUndoPack) As Bus Implements IBusEntity.Bus 'NOTE: overload rather than override!
		Set(b As Bus)
			' Reassigning the same reference is a no-op: no undo entry, no events.
			If (b Is Me.Bus) Then
				Return
			End If

			' Old value, new value, the four bus events, a property-changed callback and a
			' description built from both buses go to the undo manager; the undo pack is the
			' caller's.
			UndoManager.ExecuteUndoablePropertyChange(Of IBusEntity, Bus)(Me, StringID, BUS_PROP.Name, Me.myBus, b,
																	 ChangingBusEvent, AfterChangingBusEvent, ChangedBusEvent, ChangeBusCanceledEvent, Sub(s) MyBase.RaisePropertyChanged(s), BUS_PROP, BUS_PROP.Name,
																	 Common.Undoing.UtilFuncs.BuildChangeDescription(Of Bus)("bus", Me.TypeName, Me.Bus, b), undos,
																	 Nothing, True)
		End Set
	End Property

#End Region

#Region "Serialization"

	''' <summary>
	''' Non-Nothing only between Deserialize and a successful ResolveAllReferences, when it holds
	''' the GUID still to be matched.
	''' </summary>
	Private myResolveData As ResolveData = Nothing

	Private Class ResolveData
		Property BusID As Guid = Guid.Empty
	End Class

	Private Enum ERRS
		''' <summary>
		''' Key of the no-bus prototype, separate from keys 0 to 2 used by the connectivity check.
		''' </summary>
		NO_BUS = 7
	End Enum

	Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
		MyBase.LoadPropertyEntries(pe, sr)
		' With no bus, the sub-property value is Nothing through the null-conditional.
		pe.AddSubProperty("Bus", Me.Bus?.StringID, "Location", "", Nothing, Nothing, Nothing)
	End Sub

	Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional errLog As Log = Nothing) As Log
		errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
		' An entity without a bus is written as Guid.Empty, so the tag is always present.
		into.AddGuid(BUS_ID_TAG, If(Me.myBus Is Nothing, Guid.Empty, Me.myBus.GUID))
		Return errLog
	End Function

	Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal [from] As IInputArchiveNode, ByVal forAppVersion As Version, Optional errLog As Log = Nothing) As Log
		errLog = MyBase.Deserialize(typeTag, [from], forAppVersion, errLog)
		' Only the ID is kept here; other buses may not be loaded yet, so matching waits for
		' ResolveAllReferences.
		myResolveData = New ResolveData() With {.BusID = ExtractGuid([from], BUS_ID_TAG, StringID)}
		Return errLog
	End Function

	Public Overrides Sub ResolveAllReferences()
		MyBase.ResolveAllReferences()

		If myResolveData IsNot Nothing Then
			' A bus already set, for example by a constructor or setter, wins over the saved ID.
			If Me.myBus IsNot Nothing Then
				myResolveData = Nothing
				Return
			End If

			' The microgrid's own busses are tried first; design-option busses only when that
			' lookup fails. When neither matches, myResolveData stays set.
			If Not myMicrogrid.Busses.TryGetItem(myResolveData.BusID, Me.myBus) Then
				For Each opt As MicrogridDesignOption In myMicrogrid.DesignOptions
					For Each busOpt As BusDesignOption In opt.BusOptions
						If busOpt.Bus IsNot Nothing AndAlso busOpt.Bus.GUID = myResolveData.BusID Then
							Me.myBus = busOpt.Bus
							myResolveData = Nothing
							Return
						End If
					Next
				Next
			Else
				myResolveData = Nothing
			End If
		End If
	End Sub

	Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
		' The context string names the bus when there is one, otherwise the microgrid.
		errLog = VerifyAllReferencesResolved(If(Me.Bus Is Nothing, FirstCharUpper(Me.myMicrogrid.GetTypeAndIDString), FirstCharUpper(Me.Bus.GetTypeAndIDString) & "/" & FirstCharUpper(Me.Bus.GetTypeAndIDString)), errLog)
		Return errLog
	End Function

#End Region

#Region "Verification"

	Public Overrides Function CheckRetrofitCost(Optional errLog As Log = Nothing) As Log
		' With no bus these checks add nothing and return the validated log; the missing bus is
		' reported by CheckHasBus instead.
		If Me.Bus Is Nothing Then
			Return Common.Logging.UtilFuncs.ValidateLog(errLog)
		Else
			Return MyBase.CheckRetrofitCost($"{FirstCharUpper(Me.Bus.GetTypeAndIDString)}/{FirstCharUpper(Me.Bus.GetTypeAndIDString)}", errLog)
		End If
	End Function

	Public Overrides Function CheckHasSpecifications(Optional errLog As Log = Nothing) As Log
		If Me.Bus Is Nothing Then
			Return Common.Logging.UtilFuncs.ValidateLog(errLog)
		Else
			Return MyBase.CheckHasSpecifications($"{FirstCharUpper(Me.Bus.GetTypeAndIDString)}/{FirstCharUpper(Me.Bus.GetTypeAndIDString)}", errLog)
		End If
	End Function

	Public Overrides Function CheckHasBaselineSpecification(Optional errLog As Log = Nothing) As Log
		If Me.Bus Is Nothing Then
			Return Common.Logging.UtilFuncs.ValidateLog(errLog)
		Else
			Return MyBase.CheckHasBaselineSpecification($"{FirstCharUpper(Me.Bus.GetTypeAndIDString)}/{FirstCharUpper(Me.Bus.GetTypeAndIDString)}", errLog)
		End If
	End Function

	Public Overrides Function CheckHasFailureModes(Optional errLog As Log = Nothing) As Log
		If Me.Bus Is Nothing Then
			Return Common.Logging.UtilFuncs.ValidateLog(errLog)
		Else
			Return MyBase.CheckHasFailureModes($"{FirstCharUpper(Me.Bus.GetTypeAndIDString)}/{FirstCharUpper(Me.Bus.GetTypeAndIDString)}", errLog)
		End If
	End Function


	Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
		MyBase.GetEntryPrototypes(into)
		' Appends this class's prototypes after the base ones, so the list covers the whole
		' hierarchy.
		into.AddRange(LOGENTMGR.AllPrototypes)
	End Sub

	Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
		SpecifiedUnreliableFragileSiteEntity(Of SpecT).RegisterAllLogEntries(reg)
		LOGENTMGR.RegisterAllEntries(reg)
	End Sub

	''' <summary>
	''' Traces connections to find every bus reachable from this entity. For zero buses with a bus
	''' assigned it adds entry 0. For one bus that is not the assigned one it adds entry 1, which
	''' also fires when none is assigned. For several buses it adds entry 2, naming the first.
	''' </summary>
	Public Overridable Function CheckIsSinglyConnected(Optional errLog As Log = Nothing) As Log Implements IBusEntity.CheckIsSinglyConnected
		errLog = Logging.UtilFuncs.ValidateLog(errLog)

		Dim busses As Common.Collections.IReadOnlyCollection(Of Bus) = UtilFuncs.FindAllConnectedBusses(Me, True, True)

		If busses.Count = 0 AndAlso (Not Me.myBus Is Nothing) Then
			LOGENTMGR.AddEntryIf(0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString), FirstCharUpper(Me.myBus.GetTypeAndIDString), FirstCharUpper(Me.myMicrogrid.GetTypeAndIDString))
		ElseIf busses.Count = 1 AndAlso Not busses.First Is Me.Bus Then
			'wrong bus
			LOGENTMGR.AddEntryIf(1, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString), If(Me.myBus Is Nothing, String.Empty, FirstCharUpper(Me.myBus.GetTypeAndIDString)), FirstCharUpper(Me.myMicrogrid.GetTypeAndIDString), busses.First.GetTypeAndIDString)
		ElseIf busses.Count > 1 Then
			'multiple connections
			LOGENTMGR.AddEntryIf(2, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString), If(Me.myBus Is Nothing, String.Empty, FirstCharUpper(Me.myBus.GetTypeAndIDString)), FirstCharUpper(Me.myMicrogrid.GetTypeAndIDString), busses.First.GetTypeAndIDString)
		End If

		Return errLog
	End Function

	Public Overridable Function CheckHasBus(Optional errLog As Log = Nothing) As Log
		errLog = Logging.UtilFuncs.ValidateLog(errLog)

		If Me.myBus Is Nothing Then
			' Entry 7 is the only complaint about a missing assignment; connectivity is judged
			' separately.
			LOGENTMGR.AddEntryIf(ERRS.NO_BUS, errLog, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))
		End If

		Return errLog
	End Function

	Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
		errLog = MyBase.VerifyUsability(errLog)

		' Both checks write into the same log after the base checks; their results are not
		' reassigned because they append to that log.
		CheckIsSinglyConnected(errLog)

		CheckHasBus(errLog)

		Return errLog
	End Function
#End Region

	Private Sub me_ChangedBus(ByVal sender As IBusEntity, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Bus)) Handles Me.ChangedBus
		' The entity follows its bus into the bus's microgrid under the same undo pack, so one
		' undo restores both; a Nothing bus sets Microgrid to Nothing.
		Me.Microgrid(args.UndoPack) = args.NewValue?.Microgrid
	End Sub

	''' <summary>
	''' Fills the prototypes before any instance logs. Placeholders {0} to {3} match the argument
	''' order passed in CheckIsSinglyConnected and CheckHasBus.
	''' </summary>
	Shared Sub New()
		LOGENTMGR.Prototype(1) = MakePrototype(CType(9, LogCategories), "{0} of {2}/{1} is connected by paths to {3} which is the wrong bus.", "It is possible to create connections that attach an item to a bus to which it is not assigned.  This will cause errors in the simulation.", New String() {"The type and name of this asset.", "The type and name of the owner of this asset.", "The type and name of the microgrid owner of this asset.", "The type and name of the wrongly connected bus."})
		LOGENTMGR.Prototype(0) = MakePrototype(CType(9, LogCategories), "{0} of {2}/{1} is not connected to its bus by paths.", "Tracing the graph of the asset indicates that the asset cannot be reached from its assigned bus.", New String() {"The type and name of this asset.", "The type and name of the owner of this asset.", "The type and name of the microgrid owner of this asset."})
		LOGENTMGR.Prototype(2) = MakePrototype(CType(9, LogCategories), "{0} of {2}/{1} is connected by paths to multiple busses.  Only 1 is allowed.", "It is possible to create connections that attach a bus specific item to more than one bus.  This will cause errors in the simulation.", New String() {"The type and name of this asset.", "The type and name of the owner of this asset.", "The type and name of the microgrid owner of this asset."})
		LOGENTMGR.Prototype(ERRS.NO_BUS) = MakePrototype(CType(9, LogCategories), "Bus entity {0} is not connected/assigned to any bus.  ", "All bus entities must be connected to 1 and only 1 bus.", New String() {"The type and name of this asset."})
		LOGENTMGR.AssertEntityType(GetType(SpecifiedUnreliableFragileBusEntity(Of SpecT)))
	End Sub

	''' <summary>
	''' Creates the entity in a microgrid with no bus; it stays without one until Bus is set or
	''' Install is called.
	''' </summary>
	Public Sub New(ByVal forMG As Microgrid)
		MyBase.New(forMG)
	End Sub

	Public Sub New(ByVal b As Bus)
		' Delegates with an empty name.
		Me.New(b, String.Empty)
	End Sub

	''' <summary>
	''' The entity joins the bus's microgrid and takes the bus directly (no undo entry, no events);
	''' it is not added to any of the bus's collections.
	''' </summary>
	Public Sub New(ByVal b As Bus, ByVal name As String)
		' A Nothing bus gives a Nothing microgrid.
		MyBase.New(b?.Microgrid, name)
		myBus = b
	End Sub

	''' <summary>
	''' Copies <paramref name="copy"/> onto <paramref name="forBus"/> and that bus's microgrid.
	''' </summary>
	Public Sub New(ByVal copy As SpecifiedUnreliableFragileBusEntity(Of SpecT), ByVal forBus As Bus, Optional ByVal copyUID As Boolean = False)
		' The copy goes into forBus's microgrid, or into the source's microgrid when forBus is
		' Nothing.
		MyBase.New(copy, If(forBus?.Microgrid, copy.Microgrid), copyUID)
		myBus = forBus
	End Sub

	Public Sub New(ByVal copy As SpecifiedUnreliableFragileBusEntity(Of SpecT), Optional ByVal copyUID As Boolean = False)
		' Keeps the source's bus, so the copy ends up beside the original.
		Me.New(copy, copy.Bus, copyUID)
	End Sub


#End Region

#Region "Unusual Clone"

	Public Overloads Overrides Function Clone(ByVal forMG As Microgrid, Optional ByVal copyUID As Boolean = False) As IMicrogridEntity
		' Always throws; the bus-taking overload must be used so the clone has a bus.
		Throw New ApplicationError("A BusEntity cannot be cloned without a bus.")
	End Function

	''' <summary>
	''' Derived types build a clone attached to the given bus and its microgrid.
	''' </summary>
	Public MustOverride Overloads Function Clone(forMG As Bus, Optional copyUID As Boolean = False) As IBusEntity Implements IBusEntity.Clone

	''' <summary>
	''' Derived types attach this entity to the given bus, optionally recording the change in undos.
	''' </summary>
	Public MustOverride Overloads Sub Install(ByVal into As Bus, Optional ByVal undos As IUndoPack = Nothing) Implements IBusEntity.Install

#End Region

End Class
