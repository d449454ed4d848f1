' Defines an abstract microgrid entity tied to one bus, and handles how that bus link is changed,
' saved, restored and checked. Bus changes go through the undo manager. The resulting ChangedBus
' event then moves the entity into the new bus's microgrid under the same undo pack. Serialization
' writes only the bus GUID, and Deserialize parks it in a ResolveData record that
' ResolveAllReferences later matches against the microgrid's busses and design options. A shared
' constructor registers three error prototypes that CheckIsSinglyConnected uses when the path
' graph disagrees with the assigned bus.
Imports MDT.UtilFuncs
Imports MDT.Driver
Imports Common.Collections
Imports Common.Entities
Imports Common.DataManagement
Imports Common.Util
Imports Common.Logging
Imports Common.Events
Imports Common.Serialization
Imports Common.Identified
Imports Common.Exceptions
Imports Common.Undoing
Imports Common.Databinding
'''<summary>
'''An entity that has a reference to it's associated bus.
'''</summary>
<TypeNameAttribute("bus entity")>
Partial Public MustInherit Class BusEntity
	Inherits MicrogridEntity
	Implements IBusEntity

	''' <summary>
	''' Carries the bus GUID read by Deserialize until ResolveAllReferences can turn it into a Bus
	''' object.
	''' </summary>
	Private Class ResolveData
		Public Property BusID As Guid = Guid.Empty
	End Class


	' There is no place in hierarchy of descendents of LoadProfileAsset where an abstract Install can be applied, so we'll
	' do it here to enforce the pattern of each type of asset will be installable.
#Region "Installation"
	''' <summary>
	''' Each concrete subclass must supply a clone bound to a bus, because the microgrid-only
	''' overload below refuses to clone.
	''' </summary>
	Public MustOverride Overloads Function Clone(forMG As Bus, Optional copyUID As Boolean = False) As IBusEntity Implements IBusEntity.Clone

	Public MustOverride Overloads Sub Install(into As Bus, Optional undos As IUndoPack = Nothing) Implements IBusEntity.Install

#End Region


#Region "Events"

	''' <summary>
	''' Raised around the undoable bus change in the indexed Bus setter, which passes all four event
	''' delegates to the undo manager.
	''' </summary>
	Public Event ChangingBus As EventHandler(Of IBusEntity, ModifyingValueEventArgs(Of Bus)) Implements IBusEntity.ChangingBus
	Public Event AfterChangingBus As EventHandler(Of IBusEntity, ModifyingValueEventArgs(Of Bus)) Implements IBusEntity.AfterChangingBus
	Public Event ChangedBus As EventHandler(Of IBusEntity, ModifiedValueWithUndoEventArgs(Of Bus)) Implements IBusEntity.ChangedBus
	Public Event ChangeBusCanceled As EventHandler(Of IBusEntity, ModifyValueCanceledEventArgs(Of Bus)) Implements IBusEntity.ChangeBusCanceled

#End Region

#Region "Logging"

	Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(BusEntity), False)

	Shared Sub New()

		' Prototype keys 0, 1 and 2 are the codes CheckIsSinglyConnected passes to AddEntryIf.
		' Placeholders are {0} this asset, {1} its owner, {2} the microgrid and {3} the other bus.
		LOGENTMGR.Prototype(1) = MakePrototype(LogCategories.Error, "{0} of {2}/{1} is connected by paths to {3} which is the wrong bus.",
											   "It is possible to create connections that attach an item to a bus to which it is not assigned.  " &
											   "This will cause errors in the simulation.",
											   "The type and name of this asset.",
											   "The type and name of the owner of this asset.",
											   "The type and name of the microgrid owner of this asset.",
											   "The type and name of the wrongly connected bus.")
		LOGENTMGR.Prototype(0) = MakePrototype(LogCategories.Error, "{0} of {2}/{1} is not connected to its bus by paths.",
											   "Tracing the graph of the asset indicates that the asset cannot be reached from its " &
											   "assigned bus.",
											   "The type and name of this asset.",
											   "The type and name of the owner of this asset.",
											   "The type and name of the microgrid owner of this asset.")
		LOGENTMGR.Prototype(2) = MakePrototype(LogCategories.Error, "{0} of {2}/{1} is connected by paths to multiple busses.  Only 1 is allowed.",
											   "It is possible to create connections that attach a bus specific item to more than one bus.  " &
											   "This will cause errors in the simulation.",
											   "The type and name of this asset.",
											   "The type and name of the owner of this asset.",
											   "The type and name of the microgrid owner of this asset.")
		LOGENTMGR.AssertEntityType(GetType(BusEntity))

	End Sub

	''' <summary>
	''' Shadows the base method so the base entries are registered first and this class's three
	''' prototypes are added after them.
	''' </summary>
	Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))

		MicrogridEntity.RegisterAllLogEntries(reg)
		LOGENTMGR.RegisterAllEntries(reg)

	End Sub


	''' <summary>
	''' Check that this entitie's bus is the only bus connected to it.
	''' </summary>
	''' <param name="errLog">A log to accumulate errors.</param>
	''' <returns>The log (created if null and if errors were found).</returns>
	Public Overridable Function CheckIsSinglyConnected(Optional errLog As Log = Nothing) As Log Implements IBusEntity.CheckIsSinglyConnected

		ValidateLog(errLog)
		Dim bersc As Common.Collections.IReadOnlyCollection(Of Bus) = FindAllConnectedBusses(Of BusEntity)(Me, True, True)
		' The busses reachable by paths decide the case. None while a bus is assigned gives entry
		' 0. Exactly one that is not this entity's Bus gives entry 1. Two or more, e.g. B1 and B2,
		' give entry 2 naming the first. No reachable bus with no assigned bus logs nothing.
		If bersc.Count = 0 AndAlso myBus IsNot Nothing Then
			LOGENTMGR.AddEntryIf(0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), FirstCharUpper(myBus.GetTypeAndIDString), FirstCharUpper(myMicrogrid.GetTypeAndIDString))
		ElseIf bersc.Count = 1 AndAlso bersc.First IsNot Bus Then
			LOGENTMGR.AddEntryIf(1, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), If(myBus Is Nothing, String.Empty, FirstCharUpper(myBus.GetTypeAndIDString)), FirstCharUpper(myMicrogrid.GetTypeAndIDString), bersc.First.GetTypeAndIDString)
		ElseIf bersc.Count > 1 Then
			LOGENTMGR.AddEntryIf(2, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), If(myBus Is Nothing, String.Empty, FirstCharUpper(myBus.GetTypeAndIDString)), FirstCharUpper(myMicrogrid.GetTypeAndIDString), bersc.First.GetTypeAndIDString)
		Else
			' Everything checks out
		End If

		' The log may come back with no new entries when the connections match the assigned bus.
		Return errLog

	End Function

	''' <summary>
	''' Always throws, so callers must use the bus-taking Clone overload instead.
	''' </summary>
	Public Overloads Overrides Function Clone(ByVal forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity

		Throw New ApplicationError("A BusEntity cannot be cloned without a bus.")

	End Function

#End Region

#Region "Serialization and Deserialization"

	Private Const BUS_ID_TAG As String = "BusID"

	Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log

		errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

		' An unassigned bus is written as Guid.Empty rather than omitted, so the tag is present
		' for every entity.
		into.AddGuid(BUS_ID_TAG, If(myBus Is Nothing, Guid.Empty, myBus.GUID))

		Return errLog

	End Function

	''' <summary>
	''' Type.EmptyTypes picks the parameterless Bus property rather than the indexed one that takes
	''' an undo pack. The undo manager is given this property info.
	''' </summary>
	Private Shared ReadOnly BUS_PROP As Reflection.PropertyInfo = GetType(BusEntity).GetProperty("Bus", Type.EmptyTypes)

	' Holds the data that is read from the archive in deserialization until resolution.
	Private _resDat As ResolveData = Nothing

	Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log

		errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

		' Only the GUID is stored here; turning it into a Bus object waits until
		' ResolveAllReferences.
		_resDat = New ResolveData() With {.BusID = ExtractGuid(from, BUS_ID_TAG, StringID)}

		Return errLog

	End Function

	Public Overrides Sub ResolveAllReferences()

		MyBase.ResolveAllReferences()

		' A bus already assigned wins over the stored GUID, and the pending data is simply
		' discarded.
		If _resDat IsNot Nothing Then
			If myBus IsNot Nothing Then
				_resDat = Nothing
			Else
				' TryGetItem writes myBus directly through its ByRef argument, so resolution
				' bypasses the undo manager and the bus change events. If neither the microgrid's
				' busses nor any design option's bus matches, _resDat is kept.
				If Not myMicrogrid.Busses.TryGetItem(_resDat.BusID, myBus) Then
					For Each mgDO As MicrogridDesignOption In myMicrogrid.DesignOptions
						For Each bdo As BusDesignOption In mgDO.BusOptions
							If bdo.Bus IsNot Nothing AndAlso bdo.Bus.GUID = _resDat.BusID Then
								myBus = bdo.Bus
								_resDat = Nothing
								Exit Sub
							End If
						Next bdo
					Next mgDO
				Else
					_resDat = Nothing
				End If
			End If
		End If

	End Sub

	Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log

		' Only defers to the base check; nothing here inspects _resDat.
		errLog = MyBase.VerifyAllReferencesResolved(errLog)

		Return errLog

	End Function

#End Region

#Region "Implementation Details"

	''' <summary>
	''' Keeps the entity's microgrid in step with its bus, using the same undo pack so one undo
	''' reverts both. Clearing the bus clears the microgrid.
	''' </summary>
	Private Sub me_ChangedBus(sender As IBusEntity, args As ModifiedValueWithUndoEventArgs(Of Bus)) Handles MyClass.ChangedBus
		Me.Microgrid(args.UndoPack) = args.NewValue?.Microgrid
	End Sub

#End Region

#Region "Fields and Fields Properties"
#Region "Bus Property"

	Protected WithEvents myBus As Bus

	''' <summary>
	''' Get this entitie's bus.
	''' </summary>
	''' <returns>The bus entity's bus.</returns>
	Public Overridable Property Bus As Bus Implements IBusEntity.Bus
		Get
			Return myBus
		End Get
		Set(ByVal b As Bus)
			' Each direct assignment gets its own new undo pack with an empty description.
			Me.Bus(New UndoPack(String.Empty)) = b

		End Set
	End Property

	Public Overridable WriteOnly Property Bus(ByVal undos As IUndoPack) As Bus Implements IBusEntity.Bus
		Set(ByVal b As Bus)
			' Compares references, so assigning the bus already held records no undo step and
			' raises no events.
			If b IsNot Me.Bus Then
				' The change description is built from the old and new bus before the change runs.
				UndoManager.ExecuteUndoablePropertyChange(Of IBusEntity, Bus)(Me, StringID, "Bus", myBus, b, ChangingBusEvent, AfterChangingBusEvent, ChangedBusEvent, ChangeBusCanceledEvent, Sub(s) MyBase.RaisePropertyChanged(s), BUS_PROP, "Bus", Common.Undoing.UtilFuncs.BuildChangeDescription("bus", TypeName, Me.Bus, b), undos, Nothing, True)
			End If
		End Set
	End Property
#End Region
#End Region

	Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry, Optional ByVal sr As SiteRealization = Nothing)

		MyBase.LoadPropertyEntries(pe, sr)

		' A missing bus shows as a Nothing value under the Location category.
		pe.AddSubProperty("Bus", Bus?.StringID, "Location", "", Nothing, Nothing, Nothing)

	End Sub

	Public Overrides ReadOnly Property TypeName() As String
		Get
			Return GetTypeName(Me, "Name")
		End Get
	End Property

	Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
		MyBase.GetEntryPrototypes(into)
		' Adds this class's prototypes after the base ones, matching the order used in
		' RegisterAllLogEntries.
		into.AddRange(LOGENTMGR.AllPrototypes)
	End Sub


#Region "Constructors"

	''' <summary>
	''' Leaves myBus Nothing; the bus must be set later through the Bus property.
	''' </summary>
	Public Sub New(ByVal forMG As Microgrid, Optional ByVal needUndoMgr As Boolean = True, Optional ByVal needMapMgr As Boolean = True)
		MyBase.New(forMG, needUndoMgr, needMapMgr)
	End Sub

	Public Sub New(ByVal forBus As Bus, Optional needUndoMgr As Boolean = True, Optional ByVal needMapMgr As Boolean = True)
		' Delegates to the named constructor with an empty name.
		Me.New(forBus, String.Empty, needUndoMgr, needMapMgr)
	End Sub

	Public Sub New(ByVal copy As BusEntity, Optional ByVal copyUID As Boolean = False)
		MyBase.New(copy, copyUID)
		' The copy refers to the same Bus object as the source, not a clone of it.
		myBus = copy.myBus
	End Sub

	''' <summary>
	''' The entity joins the bus's microgrid and takes the bus directly (no change events).
	''' </summary>
	Public Sub New(ByVal forBus As Bus, ByVal name As String, Optional ByVal needUndoMgr As Boolean = True, Optional ByVal needMapMgr As Boolean = True)
		' A Nothing bus passes a Nothing microgrid to the base constructor.
		MyBase.New(forBus?.Microgrid, name, needUndoMgr, needMapMgr)
		myBus = forBus
	End Sub

	''' <summary>
	''' Copies <paramref name="copy"/> onto <paramref name="forBus"/> and that bus's microgrid.
	''' </summary>
	Public Sub New(ByVal copy As BusEntity, ByVal forBus As Bus, Optional ByVal copyUID As Boolean = False)
		' When forBus is Nothing, the copy keeps the source's microgrid, but myBus is still set to
		' Nothing.
		MyBase.New(copy, If(forBus?.Microgrid, copy.Microgrid), copyUID)
		myBus = forBus
	End Sub

#End Region

End Class
