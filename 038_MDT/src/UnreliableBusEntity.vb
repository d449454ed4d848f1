Imports Common.Logging
Imports Common.Logging.UtilFuncs
Imports Common.Serialization
Imports Common.Util.UtilFuncs
Imports Common.Exceptions
Imports Common.Undoing.UtilFuncs
Imports Common.Util
Imports Common.Undoing
Imports Common.Events
Imports Common.Events.UtilFuncs

''' <summary>
''' Represents an unreliable microgrid entity that is installed onto a bus.
''' </summary>
<Common.Util.TypeName("unreliable bus entity")>
Partial Public MustInherit Class UnreliableBusEntity
    Inherits UnreliableMicrogridEntity
    Implements IBusEntity

#Region "Fields"

    ''' <summary>
    ''' This tag is part of the saved file layout. Renaming it would stop earlier saved files
    ''' from loading their bus link.
    ''' </summary>
    Private Const BUS_ID_TAG As String = "BusID"
    ''' <summary>
    ''' Assigning this field directly skips the Bus setter, so no change events, undo entries or
    ''' microgrid update happen. Only deserialization resolution does this.
    ''' </summary>
    Protected WithEvents myBus As Bus

#End Region 'Fields

#Region "Properties"

    ''' <summary>
    ''' Returns a string that represents the name of this type of entity.
    ''' </summary>
    ''' <value>Type name.</value>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Of UnreliableBusEntity)(Me, "Name")
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

    Protected Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer)

    Shared Sub New()

        LOGENTMGR = New LogEntryManager(Of Integer)(GetType(UnreliableBusEntity), False)
        ' The integer keys 0, 1 and 2 are the IDs passed to AddEntryIf in
        ' CheckIsSinglyConnected. The description arrays list the format arguments in the
        ' order they are supplied there.
        LOGENTMGR.Prototype(1) = MakePrototype(
            LogCategories.Error,
            "{0} of {2}/{1} is connected by paths to {3} which is the wrong bus.",
            "It is possible to create connections that attach an item to a bus to which it is not assigned.  " +
            "This will cause errors in the simulation.",
            New String() {"The type and name of this asset.",
                          "The type and name of the owner of this asset.",
                          "The type and name of the microgrid owner of this asset.",
                          "The type and name of the wrongly connected bus."})
        LOGENTMGR.Prototype(0) = MakePrototype(
            LogCategories.Error,
            "{0} of {2}/{1} is not connected to its bus by paths.",
            "Tracing the graph of the asset indicates that the asset cannot be reached from its assigned bus.",
            New String() {"The type and name of this asset.",
                          "The type and name of the owner of this asset.",
                          "The type and name of the microgrid owner of this asset."})
        LOGENTMGR.Prototype(2) = MakePrototype(
            LogCategories.Error,
            "{0} of {2}/{1} is connected by paths to multiple busses.  Only 1 is allowed.",
            "It is possible to create connections that attach a bus specific item to " +
            "more than one bus.  This will cause errors in the simulation.",
            New String() {"The type and name of this asset.",
                          "The type and name of the owner of this asset.",
                          "The type and name of the microgrid owner of this asset."})

        LOGENTMGR.AssertEntityType(GetType(UnreliableBusEntity))
    End Sub

    ''' <summary>
    ''' Creates an instance.  Outcomes include installed, not installed, removed.
    ''' </summary>
    ''' <param name="forMG">The microgrid to use.</param>
    Public Sub New(ByVal forMG As Microgrid)
        MyBase.New(forMG)
        ' A newly created instance has no saved bus ID waiting for ResolveAllReferences.
        _resDat = Nothing
    End Sub

    ''' <summary>
    ''' Creates a new unreliable bus entity linked to a bus.
    ''' </summary>
    ''' <param name="b">The bus to use.</param>
    Public Sub New(ByVal b As Bus)
        Me.New(b, String.Empty)
    End Sub

    ''' <summary>
    ''' The entity joins the bus's microgrid and takes the bus directly (no undo entry, no events).
    ''' </summary>
    Public Sub New(ByVal b As Bus, ByVal name As String)
        MyBase.New(b?.Microgrid, name)
        myBus = b
    End Sub

    ''' <summary>
    ''' Copies <paramref name="copy"/> onto <paramref name="forBus"/> and that bus's microgrid.
    ''' </summary>
    Public Sub New(copy As UnreliableBusEntity, forBus As Bus, Optional copyUID As Boolean = False)
        MyBase.New(copy, If(forBus?.Microgrid, copy.Microgrid), copyUID)
        myBus = forBus
    End Sub

    ''' <summary>
    ''' Copy constructor.
    ''' </summary>
    ''' <param name="copy">The instance to copy from.</param>
    ''' <param name="copyUID">Whether to create a copy with the same unique identifier, false by default.</param>
    Public Sub New(copy As UnreliableBusEntity,
                   Optional copyUID As Boolean = False)
        ' The copy is bound to the same bus as the source.
        Me.New(copy, copy.Bus, copyUID)
    End Sub

    ''' <summary>
    ''' Installs the entity onto a bus.  If the bus is null then this acts as an uninstall.
    ''' </summary>
    ''' <param name="into">The bus into which to install the entity.  Okay to supply null.</param>
    ''' <param name="undos">An optional undo pack to put necessary undos into.</param>
    Public MustOverride Overloads Sub Install(into As Bus, Optional undos As IUndoPack = Nothing) Implements IBusEntity.Install

    ''' <summary>
    ''' Clones this instance to another bus.
    ''' </summary>
    ''' <param name="forBus">The bus to bind the clone to.</param>
    ''' <param name="copyUID">Whether to create a copy with the same unique identifier, false by default.</param>
    ''' <returns>The clone.</returns>
    Public MustOverride Overloads Function Clone(forBus As Bus,
                                                 Optional copyUID As Boolean = False) As IBusEntity _
        Implements IBusEntity.Clone

    ''' <summary>
    ''' Clones this instance to another microgrid object.
    ''' As this should be placed on a bus only, any attempt to call this will throw an application
    ''' exception.
    ''' </summary>
    ''' <param name="forMG">The microgrid to apply to the clone.</param>
    ''' <param name="copyUID">Whether to create a copy with the same unique identifier, false by default.</param>
    ''' <returns>Nothing.</returns>
    Public Overrides Function Clone(forMG As Microgrid,
                                    Optional copyUID As Boolean = False) As IMicrogridEntity
        ' A bus entity must always be cloned through the Clone(forBus) overload, because this
        ' overload always throws.
        Throw New ApplicationError("A BusEntity cannot be cloned without a bus.")
    End Function

#Region "Events"

    ''' <summary>
    ''' Event that results from a bus change attempt.
    ''' </summary>
    ''' <param name="sender">This microgrid entity.</param>
    ''' <param name="args">Modifiction event arguments with potentially cancellation.</param>
    Public Event ChangingBus(sender As IBusEntity, args As ModifyingValueEventArgs(Of Bus)) _
        Implements IBusEntity.ChangingBus

    ''' <summary>
    ''' Event that occurs after a bus changing event is reported if the change hasn't been cancelled,
    ''' but before the change occurs.
    ''' </summary>
    ''' <param name="sender">This microgrid entity.</param>
    ''' <param name="args">Modification event arguments without potentially cancellation.</param>
    Public Event AfterChangingBus(sender As IBusEntity, args As ModifyingValueEventArgs(Of Bus)) _
        Implements IBusEntity.AfterChangingBus

    ''' <summary>
    ''' Event that results from a successful property change.
    ''' </summary>
    ''' <param name="sender">This microgrid entity.</param>
    ''' <param name="args">Modifiction event arguments.</param>
    Public Event ChangedBus(sender As IBusEntity, args As ModifiedValueWithUndoEventArgs(Of Bus)) _
        Implements IBusEntity.ChangedBus

    ''' <summary>
    ''' Event that results from a canceled bus modification event.
    ''' </summary>
    ''' <param name="sender">This microgrid entity.</param>
    ''' <param name="args">Modification cancellation reason.</param>
    Public Event ChangeBusCanceled(sender As IBusEntity,
                                   args As ModifyValueCanceledEventArgs(Of Bus)) _
        Implements IBusEntity.ChangeBusCanceled

#End Region 'Events

#Region "Delegates"

    ''' <summary>
    ''' Type.EmptyTypes selects the parameterless Bus property rather than the indexed
    ''' Bus(undos) overload. GetProperty("Bus") alone would be ambiguous and throw
    ''' AmbiguousMatchException.
    ''' </summary>
    Private Shared ReadOnly BUS_PROP As System.Reflection.PropertyInfo = GetType(UnreliableBusEntity).
        GetProperty("Bus", Type.EmptyTypes)

    ''' <summary>
    ''' Gets the bus to which the entity is attached.  May be nothing.
    ''' Setting this property without udoing capability triggers a full set of events in the 
    ''' order: <see cref="ChangingBus"/>, <see cref="AfterChangingBus"/>,  
    ''' <see cref="PropertyChanging"/>, <see cref="PropertyChanged"/>, <see cref="ChangedBus"/>
    ''' </summary>
    ''' <value>Valid bus or null.</value>
    ''' <returns>Bus or null.</returns>
    Public Overloads Property Bus As Bus Implements IBusEntity.Bus
        Get
            Return myBus
        End Get
        Set(value As Bus)
            ' A fresh pack with an empty name is used so the full event sequence still fires.
            ' The pack is not kept or returned here, so callers cannot undo this change.
            Bus(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the bus to which the entity is attached.  May be nothing.
    ''' Setting this property with an undopack triggers a set of events, undo, and redo in the order: 
    ''' <see cref="ChangingBus"/>, <see cref="AfterChangingBus"/>, <see cref="UndoableProperty.PropertyValueChanging"/>, <see cref="UndoableProperty.PropertyValueChanged"/>,  
    ''' <see cref="PropertyChanged"/>, <see cref="ChangedBus"/>
    ''' </summary>
    ''' <param name="undos">A valid undopack to use for undo/redo or nothing to suppress undo/redo and events.</param>
    ''' <value>Valid bus or null.</value>
    Public Overloads WriteOnly Property Bus(undos As IUndoPack) As Bus _
        Implements IBusEntity.Bus
        Set(value As Bus)
            ' Reference comparison. Assigning the current bus again returns early, so it
            ' raises no events and adds no undo entry.
            If value Is Bus Then Return
            ' The old value is read from myBus at this moment, so undo restores whatever bus
            ' was set before this call.
            UndoManager.ExecuteUndoablePropertyChange(Of IBusEntity, Bus)(Me, StringID, "Bus",
                                                                          myBus, value,
                                                                          ChangingBusEvent, AfterChangingBusEvent,
                                                                          ChangedBusEvent, ChangeBusCanceledEvent,
                                                                          Sub(s As String) MyBase.RaisePropertyChanged(s),
                                                                          BUS_PROP,
                                                                          "Bus",
                                                                          BuildChangeDescription("bus", TypeName,
                                                                                                 Bus, value),
                                                                          undos,
                                                                          Nothing,
                                                                          True)
        End Set
    End Property

#End Region

    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' This class's three connection prototypes are appended after those of the base class.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        ' Failure-mode entries are registered together with this class's entries so both are
        ' known to the registry.
        Unreliable(Of FailureMode).RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' Checks given bus entity, whether it is singly connected to its associated bus.
    ''' </summary>
    ''' <param name="errlog">A valid log that is extended with additional logging,
    ''' or a null reference, in which case we create an object and ignore the contents</param>
    ''' <returns>Input log extnded with new entries or new log, if the input log was null</returns>
    ''' <remarks>
    ''' This has been factored out of VerifyUsability, so it can be called for BatteryInvertors, as well, 
    ''' because their verification has to differ in this aspect from normal busentities. The problem here is,
    ''' that all 3 busses in case of multilinks connect to the same internal bus, which is not necessarily
    ''' the bus of the bus entity. This causes an error, which is intended for reliable entities, but BIs
    ''' must not raise this.
    ''' </remarks>
    Public Overridable Function CheckIsSinglyConnected(Optional errLog As Log = Nothing) As Log _
        Implements IBusEntity.CheckIsSinglyConnected

        ValidateLog(errLog)

        Dim allBusses As Common.Collections.IReadOnlyCollection(Of Bus) =
            UtilFuncs.FindAllConnectedBusses(Of UnreliableBusEntity)(Me, True, True)
        ' With no reachable bus and no assigned bus, nothing is logged. The entry is added
        ' only when a bus is assigned but cannot be reached.
        If allBusses.Count = 0 AndAlso myBus IsNot Nothing Then
            LOGENTMGR.AddEntryIf(0, errLog, Me, Driver.LogEntryRegistry,
                                 FirstCharUpper(GetTypeAndIDString()),
                                 FirstCharUpper(myBus.GetTypeAndIDString()),
                                 FirstCharUpper(myMicrogrid.GetTypeAndIDString()))
        ElseIf allBusses.Count = 1 AndAlso allBusses.First IsNot Bus Then
            ' The argument order must match the placeholders of prototype 1: {0} asset, {1}
            ' assigned bus, {2} microgrid and {3} the bus actually reached.
            LOGENTMGR.AddEntryIf(1, errLog, Me, Driver.LogEntryRegistry,
                                 FirstCharUpper(GetTypeAndIDString()),
                                 FirstCharUpper(myBus?.GetTypeAndIDString()),
                                 FirstCharUpper(myMicrogrid.GetTypeAndIDString()),
                                 allBusses.First.GetTypeAndIDString())
        ElseIf allBusses.Count > 1 Then
            LOGENTMGR.AddEntryIf(2, errLog, Me, Driver.LogEntryRegistry,
                                 FirstCharUpper(GetTypeAndIDString()),
                                 FirstCharUpper(myBus?.GetTypeAndIDString()),
                                 FirstCharUpper(myMicrogrid.GetTypeAndIDString()),
                                 allBusses.First.GetTypeAndIDString())
        End If

        Return errLog

    End Function

#Region "Verification"

    ''' <summary>
    ''' Verifies if this object is usable (every parameter is set properly, etc.).
    ''' </summary>
    ''' <param name="errLog">The error log to use, null if A new one should be created.</param>
    ''' <returns>Whether the object is verified.</returns>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        ' CheckIsSinglyConnected is Overridable, so a derived class can change or drop this
        ' check without overriding VerifyUsability.
        CheckIsSinglyConnected(errLog)

        Return errLog
    End Function

#End Region 'Verification

#Region "(De)Serialization"

    Private Class ResolveData
        Public Property BusID As Guid = Guid.Empty
    End Class

    Private _resDat As ResolveData

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log

        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' The bus is saved by GUID only, and loading resolves that reference against the
        ' microgrid's buses or its design options.
        into.AddGuid(BUS_ID_TAG, If(myBus Is Nothing, Guid.Empty, myBus.GUID))

        Return errLog

    End Function

    Public Overrides Function Deserialize(typeTag As Object, [from] As IInputArchiveNode,
                                          forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log

        errLog = MyBase.Deserialize(typeTag, [from], forAppVersion, errLog)
        ' Only the GUID is read here, because the Bus object is looked up later in
        ' ResolveAllReferences.
        _resDat = New ResolveData With {.BusID = ExtractGuid([from], BUS_ID_TAG, StringID)}
        Return errLog

    End Function

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        ' _resDat is set only by Deserialize. Instances built by the constructors have nothing
        ' pending and skip resolution.
        If _resDat Is Nothing Then Return
        ' A bus assigned after loading takes precedence over the saved ID, which is then
        ' discarded.
        If myBus IsNot Nothing Then
            _resDat = Nothing : Return
        End If

        ' TryGetItem assigns myBus on success. Buses owned by the microgrid are searched
        ' first, and buses held only by design options are searched second.
        If Not myMicrogrid.Busses.TryGetItem(_resDat.BusID, myBus) Then

            For Each designOption As MicrogridDesignOption In myMicrogrid.DesignOptions
                For Each busOption As BusDesignOption In designOption.BusOptions
                    ' If the GUID matches no bus in either place, _resDat is left set and the
                    ' entity stays without a resolved bus.
                    If busOption.Bus IsNot Nothing AndAlso busOption.Bus.GUID = _resDat.BusID Then
                        myBus = busOption.Bus
                        _resDat = Nothing
                        Return
                    End If
                Next
            Next

        Else
            _resDat = Nothing
        End If

    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        Return errLog
    End Function

#End Region 'Serialization

    ''' <summary>
    ''' Keeps the entity's microgrid in step with its new bus, using the same undo pack so an
    ''' undo reverts both together. Setting the bus to Nothing also sets the microgrid to
    ''' Nothing through the null-conditional access.
    ''' </summary>
    Private Sub me_ChangedBus(sender As IBusEntity, args As ModifiedValueWithUndoEventArgs(Of Bus)) Handles Me.ChangedBus
        Me.Microgrid(args.UndoPack) = args.NewValue?.Microgrid
    End Sub

#End Region 'Methods

End Class
