' Gives a microgrid node entity one assigned bus, and keeps that bus in step with undo,
' validation, serialization and cloning. Bus changes go through SetBus to the undo manager, which
' raises the four bus events; the ChangedBus handler then moves the entity into the new bus's
' microgrid under the same undo pack. Deserialize stores only the bus GUID in _resDat, and
' ResolveAllReferences must run afterwards to turn it into a Bus object. The verification methods
' write to a shared Log using prototypes that the shared constructor fills in per closed generic
' type.
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Time
Imports Common.Undoing
Imports Common.Util

Partial Public MustInherit Class SpecifiedUnreliableFragileBusNodeEntity(Of SpecT As Specification)
    Inherits SpecifiedUnreliableFragileMicrogridNodeEntity(Of SpecT)
    Implements IBusEntity

#Region "Events"

#Region "Entity Events"

    ''' <summary>
    ''' Fired before Bus is changed.  Use this event to prepare for the change (storing old values, etc).
    ''' </summary>
    Public Event ChangingBus(sender As IBusEntity, args As ModifyingValueEventArgs(Of Bus)) Implements IBusEntity.ChangingBus

    ''' <summary>
    ''' Fired when Bus si changed.  Use this event to make additional changes based off the change (setting new default values, etc).
    ''' </summary>
    Public Event AfterChangingBus(sender As IBusEntity, args As ModifyingValueEventArgs(Of Bus)) Implements IBusEntity.AfterChangingBus

    ''' <summary>
    ''' Fired after Bus has changed.  Use to response to changes rather than change itself.
    ''' </summary>
    Public Event ChangedBus(sender As IBusEntity, args As ModifiedValueWithUndoEventArgs(Of Bus)) Implements IBusEntity.ChangedBus

    ''' <summary>
    ''' Fired when Bus has its modification canceled.
    ''' </summary>
    Public Event ChangeBusCanceled(sender As IBusEntity, args As ModifyValueCanceledEventArgs(Of Bus)) Implements IBusEntity.ChangeBusCanceled

#End Region ' Entity Events

#End Region ' Events

#Region "Constants"

    ''' <summary>
    ''' The empty type array selects the non-indexed Bus property; a lookup by name alone would be
    ''' ambiguous, because the indexed Bus(undos) overload has the same name.
    ''' </summary>
    Private Shared ReadOnly BUS_PROP As System.Reflection.PropertyInfo = GetType(SpecifiedUnreliableFragileBusNodeEntity(Of SpecT)).GetProperty("Bus", {})

    ''' <summary>
    ''' Shared fields of a generic class exist once per type argument, so each SpecT gets its own
    ''' manager and its own prototypes.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(SpecifiedUnreliableFragileBusNodeEntity(Of SpecT)), False)
    Private Enum ERRS As Integer
        NOT_CONN_TO_BUS_SINGLE = 0
        ATTACHED_TO_WRONG_BUS = 1
        MULTI_BUS = 2
        NO_BUS = 7
    End Enum

    Private Const BUS_ID_TAG As String = "BusID"

#End Region ' Constants

#Region "Static Methods"

    ''' <summary>
    ''' Shadows rather than overrides, because shared members cannot be overridable. The site
    ''' entity's entries are registered before this class's own, which the shared constructor has
    ''' already filled in.
    ''' </summary>
    Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))

        SpecifiedUnreliableFragileSiteEntity(Of SpecT).RegisterAllLogEntries(reg)

        LOGENTMGR.RegisterAllEntries(reg)

    End Sub

#End Region ' Static Methods

#Region "Fields"

    ''' <summary>
    ''' Holds the bus GUID read by Deserialize until ResolveAllReferences finds the matching Bus.
    ''' Otherwise it is Nothing, which VerifyAllReferencesResolved asserts.
    ''' </summary>
    Private _resDat As ResolveData

#End Region ' Fields

#Region "Properties"

    ''' <summary>
    ''' Assigning this field directly bypasses undo and the bus events. Only the constructors and
    ''' ResolveAllReferences do that.
    ''' </summary>
    Protected WithEvents myBus As Bus

    Public Property Bus As Bus Implements IBusEntity.Bus
        Get
            Return myBus
        End Get
        Set(b As Bus)
            ' Each plain assignment gets a fresh UndoPack, so it is not grouped with any caller's
            ' undo entries; use SetBus or Bus(undos) to group it.
            SetBus(New UndoPack, b)
        End Set
    End Property

    ''' <summary>
    ''' The identity check stops an assignment of the current bus from creating an undo entry or
    ''' raising events. The event backing delegates are passed so the undo manager can raise
    ''' Changing, AfterChanging, Changed or Canceled at the right step.
    ''' </summary>
    Public Overloads Sub SetBus(undos As IUndoPack, b As Bus)
        If Me.Bus Is b Then Exit Sub
        UndoManager.ExecuteUndoablePropertyChange(Of IBusEntity, Bus)(Me,
                                                  StringID,
                                                  "Bus",
                                                  myBus,
                                                  b,
                                                  ChangingBusEvent,
                                                  AfterChangingBusEvent,
                                                  ChangedBusEvent,
                                                  ChangeBusCanceledEvent,
                                                  Sub(s) Me.RaisePropertyChanged(s),
                                                  BUS_PROP,
                                                  "Bus",
                                                  Common.Undoing.UtilFuncs.BuildChangeDescription(Of Bus)("bus", Me.TypeName, Me.Bus, b),
                                                  undos)
    End Sub

    ''' <summary>
    ''' The undo-aware bus setter of <see cref="IBusEntity"/>; it joins the change to
    ''' <paramref name="undos"/> through SetBus.
    ''' </summary>
    Public WriteOnly Property Bus(undos As IUndoPack) As Bus Implements IBusEntity.Bus
        Set(b As Bus)
            SetBus(undos, b)
        End Set
    End Property

    Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)
        ' The null-conditional gives Nothing as the entry's value when no bus is assigned.
        pe.AddSubProperty("Bus", Me.Bus?.StringID,
                          category:="Location")
    End Sub

#End Region ' Properties

#Region "Methods"

#Region "Verification and Complience"

    ''' <summary>
    ''' Always returns the shared empty log, so this class puts no restriction on path connections;
    ''' CheckIsSinglyConnected checks the result instead.
    ''' </summary>
    Public Overrides ReadOnly Property TestCanBeConnectedToByPath(other As IMicrogridNode) As Log
        Get
            Return EMPTY_LOG
        End Get
    End Property

    ''' <summary>
    ''' With no bus there is no Microgrid/Bus context to report under, so the base check is skipped
    ''' and only the validated log is returned. Otherwise the base check runs with a context of the
    ''' microgrid and bus type-and-ID strings joined by a slash. The next three checks follow the
    ''' same pattern.
    ''' </summary>
    Public Overrides Function CheckRetrofitCost(Optional errLog As Log = Nothing) As Log
        If Me.Bus Is Nothing Then Return ValidateLog(errLog)
        Return MyBase.CheckRetrofitCost($"{FirstCharUpper(Me.Microgrid.GetTypeAndIDString)}/{FirstCharUpper(Me.Bus.GetTypeAndIDString)}", errLog)
    End Function

    Public Overrides Function CheckHasSpecifications(Optional errLog As Log = Nothing) As Log
        If Me.Bus Is Nothing Then Return ValidateLog(errLog)
        Return MyBase.CheckHasSpecifications($"{FirstCharUpper(Me.Microgrid.GetTypeAndIDString)}/{FirstCharUpper(Me.Bus.GetTypeAndIDString)}", errLog)
    End Function

    Public Overrides Function CheckHasBaselineSpecification(Optional errLog As Log = Nothing) As Log
        If Me.Bus Is Nothing Then Return ValidateLog(errLog)
        Return MyBase.CheckHasBaselineSpecification($"{FirstCharUpper(Me.Microgrid.GetTypeAndIDString)}/{FirstCharUpper(Me.Bus.GetTypeAndIDString)}", errLog)
    End Function

    Public Overrides Function CheckHasFailureModes(Optional errLog As Log = Nothing) As Log
        If Me.Bus Is Nothing Then Return ValidateLog(errLog)
        Return MyBase.CheckHasFailureModes($"{FirstCharUpper(Me.Microgrid.GetTypeAndIDString)}/{FirstCharUpper(Me.Bus.GetTypeAndIDString)}", errLog)
    End Function

    ''' <summary>
    ''' Base prototypes come first, then this class's four, so a caller sees the whole inherited
    ''' set.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Compares the busses reached through connection paths with the assigned bus. At most one
    ''' entry is written per call: none reached but one assigned, one reached that differs, or more
    ''' than one reached.
    ''' </summary>
    Public Overridable Function CheckIsSinglyConnected(Optional errLog As Log = Nothing) As Log Implements IBusEntity.CheckIsSinglyConnected
        ValidateLog(errLog)

        Dim b As IReadOnlyCollection(Of Bus) = FindAllConnectedBusses(Me, True, True)

        ' When nothing is reached and no bus is assigned, nothing is logged here; CheckHasBus
        ' reports that case.
        If b.Count = 0 AndAlso Me.myBus IsNot Nothing Then 'If unconnected, find out if it is assign but not attached.
            LOGENTMGR.AddEntryIf(ERRS.NOT_CONN_TO_BUS_SINGLE, errLog, Me, Driver.LogEntryRegistry,
                                 FirstCharUpper(Me.GetTypeAndIDString),
                                 FirstCharUpper(Me.myBus.GetTypeAndIDString),
                                 FirstCharUpper(Me.myMicrogrid.GetTypeAndIDString))
        ElseIf b.Count = 1 AndAlso Not b.First Is Me.Bus Then
            ' Also taken when no bus is assigned but exactly one is reached. The assigned-bus
            ' argument is then an empty string.
            LOGENTMGR.AddEntryIf(ERRS.ATTACHED_TO_WRONG_BUS, errLog, Me, Driver.LogEntryRegistry,
                                 FirstCharUpper(Me.GetTypeAndIDString),
                                 If(Me.myBus Is Nothing, String.Empty, FirstCharUpper(Me.myBus.GetTypeAndIDString)),
                                 FirstCharUpper(Me.myMicrogrid.GetTypeAndIDString),
                                 b.First.GetTypeAndIDString)
        ElseIf b.Count > 1 Then
            ' Only the first bus found is passed as an argument, whatever the count.
            LOGENTMGR.AddEntryIf(ERRS.MULTI_BUS, errLog, Me, Driver.LogEntryRegistry,
                                 FirstCharUpper(Me.GetTypeAndIDString),
                                 If(Me.myBus Is Nothing, String.Empty, FirstCharUpper(Me.myBus.GetTypeAndIDString)),
                                 FirstCharUpper(Me.myMicrogrid.GetTypeAndIDString),
                                 b.First.GetTypeAndIDString)
        End If
        Return errLog
    End Function

    ''' <summary>
    ''' Checks only the assigned field, not connectivity. An entity made with the microgrid-only
    ''' constructor fails here until a bus is set.
    ''' </summary>
    Public Overridable Function CheckHasBus(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If myBus Is Nothing Then
            LOGENTMGR.AddEntryIf(ERRS.NO_BUS, errLog, Driver.LogEntryRegistry,
                                 FirstCharUpper(Me.GetTypeAndIDString))
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' The base checks run first and give the log that both bus checks then append to. Their return
    ''' values are not needed, because they return that same log.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)
        Me.CheckIsSinglyConnected(errLog)
        Me.CheckHasBus(errLog)
        Return errLog
    End Function

#End Region ' Verification and Compliance

#Region "Installation"

    ''' <summary>
    ''' Derived types decide how an entity is placed into a bus, with the optional undo pack for
    ''' grouping.
    ''' </summary>
    Public MustOverride Overloads Sub Install(into As Bus, Optional undos As IUndoPack = Nothing) Implements IBusEntity.Install

#End Region ' Installation

#Region "Cloning"

    Public MustOverride Overloads Function Clone(forMG As Bus, Optional copyUID As Boolean = False) As IBusEntity Implements IBusEntity.Clone

    ''' <summary>
    ''' Cloning by microgrid alone always throws, because a bus entity needs a target bus; callers
    ''' must use the Bus overload.
    ''' </summary>
    Public Overrides Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity
        Throw New ApplicationError("A BusEntity cannot be cloned without a bus.")
    End Function

#End Region ' Cloning

#Region "Serialization"

    ''' <summary>
    ''' Writes the bus GUID under BUS_ID_TAG after the base data. Deserialize reads it back from the
    ''' same tag.
    ''' </summary>
    Public Overrides Function Serialize(typeTag As Object, into As Serialization.IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Expected: a bus is assigned; without one an empty GUID is written.
        Debug.Assert(Me.Bus IsNot Nothing)

        into.AddGuid(BUS_ID_TAG, If(Me.Bus?.GUID, Guid.Empty))

        Return errLog
    End Function

    ''' <summary>
    ''' Only the GUID is kept here; the Bus object is looked up later by ResolveAllReferences. The
    ''' entity's StringID is passed along with the tag to ExtractGuid.
    ''' </summary>
    Public Overrides Function Deserialize(typeTag As Object, from As Serialization.IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        _resDat = New ResolveData With {
            .BusID = from.ExtractGuid(BUS_ID_TAG, Me.StringID)
        }

        Return errLog
    End Function

    ''' <summary>
    ''' Base references are resolved first. Once a bus is found, or is already present, _resDat is
    ''' cleared, so a second call does nothing.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        If _resDat IsNot Nothing Then
            ' A bus that is already assigned, for example from a constructor, wins over the stored
            ' GUID.
            If Me.myBus IsNot Nothing Then
                _resDat = Nothing
                Exit Sub
            End If

            ' On a match in the microgrid's own busses, the lookup fills myBus directly, with no
            ' undo entry or events.
            If Not Me.myMicrogrid.Busses.TryGetItem(_resDat.BusID, myBus) Then
                ' Look for bus across all Design options.
                For Each mopt As MicrogridDesignOption In myMicrogrid.DesignOptions
                    For Each bopt As BusDesignOption In mopt.BusOptions
                        If bopt.Bus IsNot Nothing AndAlso bopt.Bus.GUID = _resDat.BusID Then
                            myBus = bopt.Bus
                            _resDat = Nothing
                            Exit Sub
                        End If
                    Next
                Next

            Else
                ' Found in the microgrid's own collection, so the resolve data is no longer
                ' needed.
                _resDat = Nothing
            End If


        End If
    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        ' The bus part of the context path is empty when no bus is assigned.
        errLog = MyBase.VerifyAllReferencesResolved($"{FirstCharUpper(Me.Microgrid.GetTypeAndIDString)}/{If(Me.Bus Is Nothing, String.Empty, FirstCharUpper(Me.Bus.GetTypeAndIDString))}", errLog)

        ' Reached after ResolveAllReferences, and only holds if the stored bus GUID was found.
        Debug.Assert(_resDat Is Nothing)

        Return errLog
    End Function

#End Region ' Serialization

#End Region ' Methods

#Region "Event Relays"

    ''' <summary>
    ''' Any bus change through SetBus also moves the entity into the new bus's microgrid, using the
    ''' same undo pack, so one undo reverts both. Setting the bus to Nothing sets Microgrid to
    ''' Nothing.
    ''' </summary>
    Private Sub me_ChangedBus(sender As IBusEntity, args As ModifiedValueWithUndoEventArgs(Of Bus)) Handles Me.ChangedBus
        Me.Microgrid(args.UndoPack) = args.NewValue?.Microgrid
    End Sub

#End Region ' Event Relays

#Region "Constructors"

    ''' <summary>
    ''' The placeholders follow the argument order of CheckIsSinglyConnected: {0} this asset, {1}
    ''' its assigned bus, {2} its microgrid, {3} the bus reached by paths. So "{0} of {2}/{1}" reads
    ''' as asset, then microgrid/bus.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.ATTACHED_TO_WRONG_BUS) = MakePrototype(LogCategories.Error,
                                                                        "{0} of {2}/{1} is connected by paths to {3} which is the wrong bus.",
                                                                        "It is possible to create connections that attach an item to a bus to which it is not assigned.  This will cause errors in the simulation.",
                                                                        "The type and name of this asset.",
                                                                        "The type and name of the owner of this asset.",
                                                                        "The type and name of the microgrid owner of this asset.",
                                                                        "The type and name of the wrongly connected bus.")
        LOGENTMGR.Prototype(ERRS.NOT_CONN_TO_BUS_SINGLE) = MakePrototype(LogCategories.Error,
                                                                         "{0} of {2}/{1} is not connected to its bus by paths.",
                                                                         "Tracing the graph of the asset indicates that the asset cannot be reached from its assigned bus.",
                                                                         "The type and name of this asset.",
                                                                         "The type and name of the owner of this asset.",
                                                                         "The type and name of the microgrid owner of this asset.")
        LOGENTMGR.Prototype(ERRS.MULTI_BUS) = MakePrototype(LogCategories.Error,
                                                            "{0} of {2}/{1} is connected by paths to multiple busses.  Only 1 is allowed.",
                                                            "It is possible to create connections that attach a bus specific item to more than one bus.  This will cause errors in the simulation.",
                                                            "The type and name of this asset.",
                                                            "The type and name of the owner of this asset.",
                                                            "The type and name of the microgrid owner of this asset.")
        LOGENTMGR.Prototype(ERRS.NO_BUS) = MakePrototype(LogCategories.Error,
                                                         "Bus entity {0} is not connected/assigned to any bus.  ",
                                                         "All bus entities must be connected to 1 and only 1 bus.",
                                                         "The type and name of this asset.")

        ' Called after all four prototypes are set, so the check covers the complete set for this
        ' generic type.
        LOGENTMGR.AssertEntityType(GetType(SpecifiedUnreliableFragileBusNodeEntity(Of SpecT)))
    End Sub

    ''' <summary>
    ''' Builds an entity with no bus. CheckHasBus will log NO_BUS until one is assigned.
    ''' </summary>
    Public Sub New(forMG As Microgrid)
        MyBase.New(forMG)
        _resDat = Nothing
    End Sub

    Public Sub New(b As Bus)
        Me.New(b, String.Empty)
    End Sub

    ''' <summary>
    ''' The entity joins the bus's microgrid and takes the bus directly (no undo entry, no events);
    ''' it is not added to any of the bus's collections.
    ''' </summary>
    Public Sub New(b As Bus, name As String)
        ' A Nothing bus gives a Nothing microgrid to the base constructor.
        MyBase.New(b?.Microgrid, name)
        myBus = b
        _resDat = Nothing
    End Sub

    Public Sub New(copy As SpecifiedUnreliableFragileBusNodeEntity(Of SpecT), Optional copyUID As Boolean = False)
        ' Copies onto the source's own bus.
        Me.New(copy, copy.Bus, copyUID)
    End Sub

    ''' <summary>
    ''' Copies <paramref name="copy"/> onto <paramref name="forBus"/> and that bus's microgrid.
    ''' </summary>
    Public Sub New(copy As SpecifiedUnreliableFragileBusNodeEntity(Of SpecT), forBus As Bus, Optional copyUID As Boolean = False)
        ' When forBus is Nothing, the copy keeps the source's microgrid but gets no bus.
        MyBase.New(copy, If(forBus?.Microgrid, copy.Microgrid), copyUID)
        myBus = forBus
        _resDat = Nothing
    End Sub

#End Region ' Constructors

#Region "Nested Types"

    ''' <summary>
    ''' Carries data from Deserialize to ResolveAllReferences. A fresh instance starts with
    ''' Guid.Empty until BusID is set.
    ''' </summary>
    Private Class ResolveData
        Public Property BusID As Guid = Guid.Empty
    End Class

#End Region ' Nested Types

End Class
