' Base class for microgrid entities that belong to a single bus: it holds the bus reference,
' validates bus membership and saves and restores the bus link. Bus changes made through the Bus
' properties pass through the undo manager with four bus events. The ChangedBus handler then moves
' the entity to the new bus's microgrid. Saving writes only the bus GUID. Loading keeps that GUID
' in a ResolveData object until ResolveAllReferences finds the matching Bus. Validation uses log
' prototypes that the shared constructor builds and RegisterAllLogEntries publishes.
Imports Common.Collections
Imports Common.DataManagement
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

Partial Public MustInherit Class SpecifiedUnreliableBusEntity(Of SpecT As Specification)
    Inherits SpecifiedUnreliableMicrogridEntity(Of SpecT)
    Implements IBusEntity

    ''' <summary>
    ''' The four bus events are passed together to ExecuteUndoablePropertyChange by the Bus setter.
    ''' ChangedBus is also handled in this class to keep the microgrid in step with the bus.
    ''' </summary>
    Public Event ChangingBus As Common.Events.UtilFuncs.EventHandler(Of IBusEntity, ModifyingValueEventArgs(Of Bus)) Implements IBusEntity.ChangingBus

    Public Event AfterChangingBus As Common.Events.UtilFuncs.EventHandler(Of IBusEntity, ModifyingValueEventArgs(Of Bus)) Implements IBusEntity.AfterChangingBus

    Public Event ChangedBus As Common.Events.UtilFuncs.EventHandler(Of IBusEntity, ModifiedValueWithUndoEventArgs(Of Bus)) Implements IBusEntity.ChangedBus

    Public Event ChangeBusCanceled As Common.Events.UtilFuncs.EventHandler(Of IBusEntity, ModifyValueCanceledEventArgs(Of Bus)) Implements IBusEntity.ChangeBusCanceled

#Region "Log Entries"

    ''' <summary>
    ''' Each value is the integer key for a prototype built in the shared constructor, and the same
    ''' key picks the entry when a check logs a problem.
    ''' </summary>
    Private Enum ERRS
        SINGLY_CONNECTED_VIOLATION_NULL_BUS = 0
        SINGLY_CONNECTED_VIOLATION_WRONG_BUS = 1
        SINGLY_CONNECTED_VIOLATION_MULTIPLE_BUSSES = 2
        NO_BUS = 7
    End Enum

    ''' <summary>
    ''' Because the class is generic, each SpecT gets its own copy of this shared manager, and the
    ''' shared constructor runs once per closed type.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(SpecifiedUnreliableBusEntity(Of SpecT)), False)

    ''' <summary>
    ''' Placeholders follow the argument order the checks pass: {0} this asset, {1} its bus (owner),
    ''' {2} its microgrid and, for WRONG_BUS only, {3} the bus actually reached.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.SINGLY_CONNECTED_VIOLATION_WRONG_BUS) = MakePrototype(LogCategories.Error,
                                                                                       "{0} of {2}/{1} is connected by paths to {3} which is the wrong bus.",
                                                                                       "It is possible to create connections that attach an item to a bus to which it is not assigned.  This will cause errors in the simulation.",
                                                                                       "The type and name of this asset.", "The type and name of the owner of this asset.", "The type and name of the microgrid owner of this asset.", "The type and name of the wrongly connected bus.")
        LOGENTMGR.Prototype(ERRS.SINGLY_CONNECTED_VIOLATION_NULL_BUS) = MakePrototype(LogCategories.Error, "{0} of {2}/{1} is not connected to its bus by paths.",
                                                                                      "Tracing the graph of the asset indicates that the asset cannot be reached from its assigned bus.",
                                                                                      "The type and name of this asset.", "The type and name of the owner of this asset.", "The type and name of the microgrid owner of this asset.")
        LOGENTMGR.Prototype(ERRS.SINGLY_CONNECTED_VIOLATION_MULTIPLE_BUSSES) = MakePrototype(LogCategories.Error,
                                                                                             "{0} of {2}/{1} is connected by paths to multiple busses.  Only 1 is allowed.",
                                                                                             "It is possible to create connections that attach a bus specific item to more than one bus.  This will cause errors in the simulation.",
                                                                                             "The type and name of this asset.", "The type and name of the owner of this asset.", "The type and name of the microgrid owner of this asset.")
        LOGENTMGR.Prototype(ERRS.NO_BUS) = MakePrototype(LogCategories.Error,
                                                         "Bus entity {0} is not connected/assigned to any bus.  ",
                                                         "All bus entities must be connected to 1 and only 1 bus.",
                                                         "The type and name of this asset.")
        LOGENTMGR.AssertEntityType(GetType(SpecifiedUnreliableBusEntity(Of SpecT)))
    End Sub

    ''' <summary>
    ''' Lower-level entries are registered before this class's own entries, so the registry holds
    ''' the whole hierarchy after one call.
    ''' </summary>
    Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))

        'First, register the log entries for all lower classes...
        SpecifiedUnreliableSiteEntity(Of SpecT).RegisterAllLogEntries(reg)

        'now this class...
        LOGENTMGR.RegisterAllEntries(Of String)(reg)
    End Sub

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Leaves the bus unset, so CheckHasBus logs NO_BUS until a bus is assigned.
    ''' </summary>
    Public Sub New(ByVal forMG As Microgrid)
        MyBase.New(forMG)
    End Sub

    Public Sub New(ByVal b As Bus)
        Me.New(b, String.Empty)
    End Sub

    ''' <summary>
    ''' The entity joins the bus's microgrid and takes the bus directly (no undo entry, no events);
    ''' it is not added to any of the bus's collections.
    ''' </summary>
    Public Sub New(ByVal b As Bus, ByVal name As String)
        ' A Nothing bus gives a Nothing microgrid to the base constructor.
        MyBase.New(b?.Microgrid, name)
        myBus = b
    End Sub

    ''' <summary>
    ''' Copies <paramref name="copy"/> onto <paramref name="forBus"/> and that bus's microgrid.
    ''' </summary>
    Public Sub New(ByVal copy As SpecifiedUnreliableBusEntity(Of SpecT), ByVal forBus As Bus, Optional ByVal copyUID As Boolean = False)
        ' When forBus is Nothing, the copy stays in the source entity's microgrid but has no bus.
        MyBase.New(copy, If(forBus?.Microgrid, copy.Microgrid), copyUID)
        myBus = forBus
    End Sub

    Public Sub New(ByVal copy As SpecifiedUnreliableBusEntity(Of SpecT), Optional ByVal copyUID As Boolean = False)
        ' The copy is placed on the same bus as the source.
        Me.New(copy, copy.Bus, copyUID)
    End Sub

#End Region

#Region "Bus Handling"

    Public MustOverride Overloads Sub Install(ByVal into As Bus, Optional ByVal undos As IUndoPack = Nothing) Implements IBusEntity.Install

    Public MustOverride Overloads Function Clone(ByVal forMG As Bus, Optional ByVal copyUID As Boolean = False) As IBusEntity Implements IBusEntity.Clone

    ''' <summary>
    ''' Type.EmptyTypes selects the parameterless Bus property rather than the overload that takes
    ''' an undo pack. This PropertyInfo is handed to the undo manager.
    ''' </summary>
    Private Shared ReadOnly BUS_PROP As Reflection.PropertyInfo = GetType(SpecifiedUnreliableBusEntity(Of SpecT)).GetProperty("Bus", Type.EmptyTypes)
    ''' <summary>
    ''' Written directly by the constructors and by ResolveAllReferences, which bypasses undo
    ''' recording and the bus events. Only the Bus setters go through the undo manager.
    ''' </summary>
    Protected WithEvents myBus As Bus

    Public Overloads Property Bus() As Bus Implements IBusEntity.Bus
        Get
            Return myBus
        End Get
        Set(ByVal b As Bus)
            ' Even a plain assignment goes through the undoable path, using a fresh, unnamed
            ' UndoPack.
            Me.Bus(New UndoPack("")) = b
        End Set
    End Property

    Public Overloads WriteOnly Property Bus(ByVal undos As IUndoPack) As Bus Implements IBusEntity.Bus
        Set(ByVal b As Bus)
            ' Assigning the current bus again does nothing: no events are raised and no undo entry
            ' is made.
            If b Is Me.Bus Then Exit Property
            ' Passes the old value (myBus), the new value, the four events, the property-changed
            ' callback and a description built from the current and new bus.
            Me.UndoManager.ExecuteUndoablePropertyChange(Me, Me.StringID, "Bus", myBus, b,
                                                         ChangingBusEvent, AfterChangingBusEvent, ChangedBusEvent, ChangeBusCanceledEvent,
                                                         Sub(s As String) RaisePropertyChanged(s), BUS_PROP, "Bus", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Bus)("bus", Me.TypeName, Me.Bus, b), undos)
        End Set
    End Property

    ''' <summary>
    ''' Holds the bus GUID read by Deserialize until ResolveAllReferences turns it into a Bus
    ''' reference.
    ''' </summary>
    Private Class ResolveData
        Private _BusID As Guid = Guid.Empty
        Public Property BusID As Guid
            Get
                Return _BusID
            End Get
            Set(value As Guid)
                _BusID = value
            End Set
        End Property
    End Class

    Private _resDat As ResolveData = Nothing

    Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry, Optional ByVal sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)
        ' With no bus, the sub-property value is Nothing instead of a StringID.
        pe.AddSubProperty("Bus", Bus?.StringID, "Location")
    End Sub

    Public Overrides Function CheckRetrofitCost(Optional ByVal errLog As Log = Nothing) As Log
        ' With no bus, only the log is validated and returned. Otherwise, the overload taking an
        ' owner path runs with a path built from the bus's type-and-ID string.
        If Bus Is Nothing Then Return ValidateLog(errLog)
        Return CheckRetrofitCost(FirstCharUpper(Bus.GetTypeAndIDString()) + "/" + FirstCharUpper(Bus.GetTypeAndIDString()), errLog)
    End Function

    Public Overrides Function CheckHasSpecifications(Optional errLog As Log = Nothing) As Log
        If Bus Is Nothing Then Return ValidateLog(errLog)
        Return CheckHasSpecifications(FirstCharUpper(Bus.GetTypeAndIDString()) + "/" + FirstCharUpper(Bus.GetTypeAndIDString()), errLog)
    End Function

    Public Overrides Function CheckHasBaselineSpecification(Optional errLog As Log = Nothing) As Log
        If Bus Is Nothing Then Return ValidateLog(errLog)
        Return CheckHasBaselineSpecification(FirstCharUpper(Bus.GetTypeAndIDString()) + "/" + FirstCharUpper(Bus.GetTypeAndIDString()), errLog)
    End Function

    Public Overrides Function CheckHasFailureModes(Optional errLog As Log = Nothing) As Log
        If Bus Is Nothing Then Return ValidateLog(errLog)
        Return CheckHasFailureModes(FirstCharUpper(Bus.GetTypeAndIDString()) + "/" + FirstCharUpper(Bus.GetTypeAndIDString()), errLog)
    End Function


    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Example: if the paths reach only B2 while Bus is B1, WRONG_BUS is logged with {3} = B2.
    ''' Reaching no bus logs NULL_BUS only when a bus is assigned. Reaching exactly the assigned bus
    ''' logs nothing. Reaching two or more buses logs MULTIPLE_BUSSES.
    ''' </summary>
    Public Overridable Function CheckIsSinglyConnected(Optional ByVal errLog As Log = Nothing) As Log Implements IBusEntity.CheckIsSinglyConnected
        ValidateLog(errLog)

        Dim connectedBusses As IReadOnlyCollection(Of Bus) = UtilFuncs.FindAllConnectedBusses(Me, True)
        If connectedBusses.Count = 0 AndAlso myBus IsNot Nothing Then
            LOGENTMGR.AddEntryIf(ERRS.SINGLY_CONNECTED_VIOLATION_NULL_BUS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString()), FirstCharUpper(myBus.GetTypeAndIDString()), FirstCharUpper(myMicrogrid.GetTypeAndIDString()))
        ElseIf connectedBusses.Count = 1 AndAlso connectedBusses.First() IsNot Me.Bus Then
            LOGENTMGR.AddEntryIf(ERRS.SINGLY_CONNECTED_VIOLATION_WRONG_BUS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString()), FirstCharUpper(myBus?.GetTypeAndIDString()), FirstCharUpper(myMicrogrid.GetTypeAndIDString()), connectedBusses.First().GetTypeAndIDString())
        ElseIf connectedBusses.Count > 1 Then
            LOGENTMGR.AddEntryIf(ERRS.SINGLY_CONNECTED_VIOLATION_MULTIPLE_BUSSES, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString()), FirstCharUpper(myBus?.GetTypeAndIDString()), FirstCharUpper(myMicrogrid.GetTypeAndIDString()), connectedBusses.First().GetTypeAndIDString())
        End If
        Return errLog
    End Function

    Public Overridable Function CheckHasBus(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' Only the absence of an assigned bus is checked here. Path connectivity is
        ' CheckIsSinglyConnected's job.
        If myBus Is Nothing Then LOGENTMGR.AddEntryIf(ERRS.NO_BUS, errLog, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))
        Return errLog
    End Function

    ''' <summary>
    ''' The base checks run first, then connectivity, then bus presence, all into one log. An entity
    ''' with no bus and no paths gets NO_BUS but no connectivity entry.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)
        CheckIsSinglyConnected(errLog)
        CheckHasBus(errLog)
        Return errLog
    End Function

    ''' <summary>
    ''' A bus entity needs a bus to be copied, so this overload always throws. Callers must use the
    ''' Clone overload that takes a Bus.
    ''' </summary>
    Public Overloads Overrides Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity
        Throw New ApplicationError("A BusEntity cannot be cloned without a bus.")
    End Function


    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' A missing bus is written as Guid.Empty.
        into.AddGuid(BUS_ID_TAG, If(myBus Is Nothing, Guid.Empty, myBus.GUID))
        Return errLog
    End Function

    Private Const BUS_ID_TAG As String = "BusID"

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' The bus is not looked up here. The GUID waits in _resDat for ResolveAllReferences.
        _resDat = New ResolveData With {.BusID = from.ExtractGuid(BUS_ID_TAG, StringID)}
        Return errLog
    End Function

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ' Nothing is pending unless Deserialize ran.
        If _resDat Is Nothing Then Exit Sub
        ' A bus that is already set wins, and the pending GUID is dropped.
        If myBus IsNot Nothing Then
            _resDat = Nothing
            Exit Sub
        End If
        ' On success, TryGetItem fills myBus by reference. On failure, every design option's bus
        ' options are searched and the first bus with a matching GUID is taken.
        If Not myMicrogrid.Busses.TryGetItem(_resDat.BusID, myBus) Then
            'If we can't find the bus at the microgrid level, brute force search for it.
            For Each opt As MicrogridDesignOption In myMicrogrid.DesignOptions
                For Each b As BusDesignOption In opt.BusOptions
                    If b.Bus Is Nothing Then Continue For
                    If b.Bus.GUID = _resDat.BusID Then
                        myBus = b.Bus
                        _resDat = Nothing
                        Exit Sub
                    End If
                Next b
            Next opt
            ' No match was found anywhere, so _resDat stays pending and myBus stays Nothing.
            Exit Sub
        End If
        ' Reached only after the microgrid-level lookup succeeds.
        _resDat = Nothing
    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        ' The context string is the microgrid's type-and-ID when there is no bus. Otherwise, it is
        ' built from the bus's type-and-ID string.
        errLog = VerifyAllReferencesResolved(If(Bus Is Nothing, FirstCharUpper(myMicrogrid.GetTypeAndIDString()), FirstCharUpper(Bus.GetTypeAndIDString()) + "/" + FirstCharUpper(Bus.GetTypeAndIDString())), errLog)
        Return errLog
    End Function

#End Region

#Region "Forwarding"

    ''' <summary>
    ''' Moves the entity to the new bus's microgrid and records that change in the same undo pack as
    ''' the bus change. Moving to a Nothing bus sets the microgrid to Nothing.
    ''' </summary>
    Private Sub me_ChangedBus(ByVal sender As IBusEntity, ByVal args As ModifiedValueWithUndoEventArgs(Of Bus)) Handles Me.ChangedBus
        Me.Microgrid(args.UndoPack) = args.NewValue?.Microgrid
    End Sub

#End Region

End Class
