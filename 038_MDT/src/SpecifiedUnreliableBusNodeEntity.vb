Imports Common
Imports Common.Collections
Imports Common.Logging
Imports Common.Undoing
Imports Common.Data
Imports Common.Databinding
Imports Common.Events
Imports Common.Structures
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports Common.DataManagement
Imports Common.Identified
Imports Common.Exceptions
Imports Common.Serialization
Imports Common.Units
Imports Common.Units.SingleValued
Imports Common.Units.MultiValued
Imports Common.Units.UnitFuncs

''' <summary>An asset connected to the network</summary>
Partial Public MustInherit Class SpecifiedUnreliableBusNodeEntity(Of SpecT As Specification)
    Inherits SpecifiedUnreliableMicrogridNodeEntity(Of SpecT)
    Implements IBusEntity

    Public MustOverride Overloads Sub Install(ByVal into As Bus, Optional ByVal undos As IUndoPack = Nothing) Implements IBusEntity.Install
    ''' <summary>
    ''' This is the only clone path that works for bus entities, because the Microgrid overload
    ''' below always throws.
    ''' </summary>
    Public MustOverride Overloads Function Clone(ByVal forMG As Bus, Optional ByVal copyUID As Boolean = False) As IBusEntity Implements IBusEntity.Clone

#Region " Properties "
    Public Event ChangingBus As EventHandler(Of IBusEntity, ModifyingValueEventArgs(Of Bus)) _
    Implements IBusEntity.ChangingBus
    Public Event AfterChangingBus As EventHandler(Of IBusEntity, ModifyingValueEventArgs(Of Bus)) _
    Implements IBusEntity.AfterChangingBus
    Public Event ChangedBus As EventHandler(Of IBusEntity, ModifiedValueWithUndoEventArgs(Of Bus)) _
    Implements IBusEntity.ChangedBus
    Public Event ChangeBusCanceled As EventHandler(Of IBusEntity, ModifyValueCanceledEventArgs(Of Bus)) _
    Implements IBusEntity.ChangeBusCanceled
    ''' <summary>
    ''' Type.EmptyTypes selects the Bus property that takes no index, not the WriteOnly
    ''' Bus(undos) overload, so the undo manager reports changes against the plain property.
    ''' </summary>
    Private Shared ReadOnly BUS_PROP As System.Reflection.PropertyInfo = GetType(SpecifiedUnreliableBusNodeEntity(Of SpecT)).GetProperty("Bus", Type.EmptyTypes)
    ''' <summary>Gets the bus to which this entity is attached.</summary>
    ''' <returns></returns>
    ''' <remarks>IMPORTANT!  If setting, this assumes that the underlying node-centric connections
    ''' have also been set/changed so that this entity is on a path to the bus.  The value of this
    ''' property is subordinate to the topology of the connections and is meant to make lookups of
    ''' the owning bus faster and simpler for derived entities.  For setting busses, higher order functions
    ''' should be used that manage both the connections and the busses.  In essence this represents
    ''' a cache of the specific bus connected to by paths in the network, but is subject checking by
    ''' verifications.</remarks>
    Protected WithEvents myBus As Bus
    Public Property Bus() As Bus Implements IBusEntity.Bus
        Get
            Return myBus
        End Get
        Set(ByVal b As Bus)
            ' Plain assignment goes through the undoable setter with a fresh UndoPack, so it
            ' still raises the change events and records an undo item.
            Me.Bus(New UndoPack("")) = b
        End Set
    End Property

    ''' <summary>Sets the bus.  Note that this requires that connections have already been added that 
    ''' physically connect this item to the bus.  It records the opposite change in the connections list.</summary>
    ''' <param name="undos">The collection of undo items to which the bus undo item will be added.</param>
    Public WriteOnly Property Bus(ByVal undos As IUndoPack) As Bus Implements IBusEntity.Bus
        Set(ByVal b As Bus)
            ' This compares references, so assigning the same bus again (including Nothing
            ' over Nothing) raises no events and adds nothing to the undo pack.
            If Me.Bus IsNot b Then
                ' The ...Event names are the hidden delegate fields behind the events declared
                ' above, and they are Nothing while no handler is attached. The old value is
                ' read from myBus itself.
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Me, StringID, "Bus", myBus, b, _
                                                      ChangingBusEvent, AfterChangingBusEvent, ChangedBusEvent, ChangeBusCanceledEvent, _
                                                      AddressOf MyBase.RaisePropertyChanged, BUS_PROP, _
                                                      "Bus", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Bus)("bus", TypeName, Me.Bus, b), _
                                                      undos)
            End If
        End Set
    End Property
#End Region 'Properties

#Region "Serialization"

    Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry, Optional ByVal sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)
        ' The null-conditional writes Nothing as the bus id when no bus is assigned, instead
        ' of throwing.
        pe.AddSubProperty("Bus", Me.Bus?.StringID, "Location")
    End Sub

#End Region 'Serialization


    ''' <summary>
    ''' With no bus, the log is only validated and the bus-scoped check is skipped. The same
    ''' holds for the three checks below.
    ''' </summary>
    Public Overrides Function CheckRetrofitCost(Optional ByVal errLog As Log = Nothing) As Log
        If Me.Bus Is Nothing Then
            Return ValidateLog(errLog)
        Else
            Return CheckRetrofitCost(FirstCharUpper(Me.Bus.GetTypeAndIDString) & "/" & FirstCharUpper(Me.Bus.GetTypeAndIDString), errLog)
        End If
    End Function

    Public Overrides Function CheckHasSpecifications(Optional ByVal errLog As Log = Nothing) As Log
        If Me.Bus Is Nothing Then
            Return ValidateLog(errLog)
        Else
            Return CheckHasSpecifications(FirstCharUpper(Me.Bus.GetTypeAndIDString) & "/" & FirstCharUpper(Me.Bus.GetTypeAndIDString), errLog)
        End If
    End Function

    Public Overrides Function CheckHasBaselineSpecification(Optional ByVal errLog As Log = Nothing) As Log
        If Me.Bus Is Nothing Then
            Return ValidateLog(errLog)
        Else
            Return CheckHasBaselineSpecification(FirstCharUpper(Me.Bus.GetTypeAndIDString) & "/" & FirstCharUpper(Me.Bus.GetTypeAndIDString), errLog)
        End If
    End Function

    Public Overrides Function CheckHasFailureModes(Optional ByVal errLog As Log = Nothing) As Log
        If Me.Bus Is Nothing Then
            Return ValidateLog(errLog)
        Else
            Return CheckHasFailureModes(FirstCharUpper(Me.Bus.GetTypeAndIDString) & "/" & FirstCharUpper(Me.Bus.GetTypeAndIDString), errLog)
        End If
    End Function

    Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' This is a shared field of a generic class, so each SpecT gets its own manager, and
    ''' Shared Sub New fills it once per SpecT.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(SpecifiedUnreliableBusNodeEntity(Of SpecT)), False)
    ''' <summary>
    ''' Prototypes 0, 1 and 2 are set with literal indices below, so NO_BUS must not take one of
    ''' those values.
    ''' </summary>
    Private Enum ERRS
        NO_BUS = 7
    End Enum
    Shared Sub New()
        ' Call sites pass the asset as {0}, the assigned bus as {1}, the microgrid as {2} and
        ' the connected bus as {3}. The message shows {2}/{1}.
        LOGENTMGR.Prototype(1) = MakePrototype(LogCategories.Error, _
                                  "{0} of {2}/{1} is connected by paths to {3} which is the wrong bus.", _
                                  "It is possible to create connections that attach an item to a bus to which it is not assigned.  " & _
                                    "This will cause errors in the simulation.", _
                                  "The type and name of this asset.", _
                                  "The type and name of the owner of this asset.", _
                                  "The type and name of the microgrid owner of this asset.", _
                                  "The type and name of the wrongly connected bus.")
        LOGENTMGR.Prototype(0) = MakePrototype(LogCategories.Error, _
                                  "{0} of {2}/{1} is not connected to its bus by paths.", _
                                  "Tracing the graph of the asset indicates that the asset cannot be reached from its assigned bus.", _
                                  "The type and name of this asset.", _
                                  "The type and name of the owner of this asset.", _
                                  "The type and name of the microgrid owner of this asset.")
        LOGENTMGR.Prototype(2) = MakePrototype(LogCategories.Error, _
                                  "{0} of {2}/{1} is connected by paths to multiple busses.  Only 1 is allowed.", _
                                  "It is possible to create connections that attach a bus specific item to more than one bus.  " & _
                                    "This will cause errors in the simulation.", _
                                  "The type and name of this asset.", _
                                  "The type and name of the owner of this asset.", _
                                  "The type and name of the microgrid owner of this asset.")
        LOGENTMGR.Prototype(ERRS.NO_BUS) = MakePrototype(LogCategories.Error, _
                                  "Bus entity {0} is not connected/assigned to any bus.  ", _
                                  "All bus entities must be connected to 1 and only 1 bus.", _
                                  "The type and name of this asset.")

        ' This runs only after every prototype above has been assigned.
        LOGENTMGR.AssertEntityType(GetType(SpecifiedUnreliableBusNodeEntity(Of SpecT)))
    End Sub
    Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' The SpecifiedUnreliableSiteEntity entries are registered before this class's own
        ' entries.
        SpecifiedUnreliableSiteEntity(Of SpecT).RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    Public Overridable Function CheckIsSinglyConnected(Optional ByVal errLog As Log = Nothing) As Log Implements IBusEntity.CheckIsSinglyConnected
        ValidateLog(errLog)

        ' No path and no assigned bus logs nothing here, because CheckHasBus reports that
        ' case. Several busses log entry 2 even if the assigned bus is among them, and only
        ' the first bus found is named.
        Dim bs As IReadOnlyCollection(Of Bus) = FindAllConnectedBusses(Me)
        If bs.Count = 0 AndAlso Me.myBus IsNot Nothing Then
            LOGENTMGR.AddEntryIf(0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString), FirstCharUpper(Me.myBus.GetTypeAndIDString), FirstCharUpper(myMicrogrid.GetTypeAndIDString)) 'not connected to anything; this is just an error
        ElseIf bs.Count = 1 AndAlso Not bs.First Is Me.Bus Then
            LOGENTMGR.AddEntryIf(1, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString), FirstCharUpper(If(Me.myBus?.GetTypeAndIDString, String.Empty)), FirstCharUpper(myMicrogrid.GetTypeAndIDString), bs.First.GetTypeAndIDString)
        ElseIf bs.Count > 1 Then
            LOGENTMGR.AddEntryIf(2, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString), FirstCharUpper(If(Me.myBus?.GetTypeAndIDString, String.Empty)), FirstCharUpper(myMicrogrid.GetTypeAndIDString), bs.First.GetTypeAndIDString)
        End If

        Return errLog
    End Function

    Public Overridable Function CheckHasBus(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If Me.myBus Is Nothing Then
            LOGENTMGR.AddEntryIf(ERRS.NO_BUS, errLog, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString)) 'not connected to anything; this is just an error
        End If
        Return errLog
    End Function

    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)
        ' Both checks append to the same log after the base checks, so one pass collects every
        ' connectivity and assignment entry.
        CheckIsSinglyConnected(errLog)
        CheckHasBus(errLog)
        Return errLog
    End Function

    Public Overrides Function Clone(ByVal forMG As Microgrid, Optional ByVal copyUID As Boolean = False) As IMicrogridEntity
        ' This overload always throws. Copies must go through Clone(Bus, copyUID) so the copy
        ' has a bus.
        Throw New ApplicationError("A BusEntity cannot be cloned without a bus.")
    End Function

    ''' <summary> Saves this component state to the given output archive node. </summary>
    ''' <param name="typeTag"> The tag to use for this item's type. </param>
    ''' <param name="into"> output archive node in which to write. </param>
    ''' <param name="forAppVersion"> The version of the app that the stream should be compatible with.  For now this is always the current. </param>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' Only the GUID is written. On load, ResolveAllReferences turns it back into a Bus,
        ' first in the microgrid and then in its design options.
        into.AddGuid(BUS_ID_TAG, If(myBus Is Nothing, Guid.Empty, myBus.GUID))
        Return errLog
    End Function
    Private Const BUS_ID_TAG As String = "BusID"

    ''' <summary>
    ''' Holds the bus id read by Deserialize until ResolveAllReferences can find the Bus object.
    ''' Nothing means there is nothing left to resolve.
    ''' </summary>
    Private _resDat As ResolveData
    Private Class ResolveData
        Public Property BusID As Guid
        Public Sub New()
            BusID = Guid.Empty
        End Sub
    End Class

    ''' <summary> Loads this component state from the given input archive node. </summary>
    ''' <param name="typeTag"> The tag to use for this item's type. </param>
    ''' <param name="from"> The archive node from which to read. </param>
    ''' <param name="forAppVersion"> The version of the app that the stream should be compatible with.  For now this is always the current. </param>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        _resDat = New ResolveData With {
            .BusID = ExtractGuid(from, BUS_ID_TAG, Me.StringID)
        }
        Return errLog
    End Function

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ' _resDat is Nothing when the entity was constructed rather than loaded, or when its
        ' bus has already been resolved.
        If _resDat IsNot Nothing Then
            ' An already assigned bus takes precedence, and the stored id is discarded without
            ' being compared to it.
            If Me.myBus IsNot Nothing Then
                _resDat = Nothing
                Exit Sub
            Else
                'see if we can find the bus in the microgrid
                If Not myMicrogrid.Busses.TryGetItem(_resDat.BusID, myBus) Then
                    'else, look through design options - this handles resolving the case where one of the options
                    'is selected and had this asset assigned but it isn't yet set to the microgrid, so the bus 
                    'lookup above will fail.
                    For Each mdo As MicrogridDesignOption In myMicrogrid.DesignOptions
                        ' If no design option holds the bus either, _resDat stays set and
                        ' myBus stays Nothing.
                        For Each bdo As BusDesignOption In mdo.BusOptions
                            If bdo.Bus IsNot Nothing AndAlso bdo.Bus.GUID = _resDat.BusID Then
                                ' Writing the field directly skips the Bus setter, so no
                                ' events fire, no undo item is recorded and me_ChangedBus does
                                ' not update the microgrid.
                                myBus = bdo.Bus
                                _resDat = Nothing
                                Exit Sub
                            End If
                        Next
                    Next
                Else
                    _resDat = Nothing
                End If
            End If
        End If
    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
        errLog = VerifyAllReferencesResolved(If(Me.Bus Is Nothing, FirstCharUpper(myMicrogrid.GetTypeAndIDString), FirstCharUpper(Me.Bus.GetTypeAndIDString) & "/" & FirstCharUpper(Me.Bus.GetTypeAndIDString)), errLog)
        Return errLog
    End Function

    ''' <summary>
    ''' The microgrid follows the new bus inside the same undo pack, so one undo restores both.
    ''' Clearing the bus also clears the microgrid.
    ''' </summary>
    Private Sub me_ChangedBus(ByVal sender As IBusEntity, ByVal args As ModifiedValueWithUndoEventArgs(Of Bus)) Handles Me.ChangedBus
        Microgrid(args.UndoPack) = args.NewValue?.Microgrid
    End Sub

    ''' <summary>Creates a new entity with the given microgrid</summary>
    Public Sub New(ByVal forMG As Microgrid)
        MyBase.New(forMG)
        ' An entity created for a microgrid starts with no pending bus id to resolve.
        _resDat = Nothing
    End Sub

    Public Sub New(ByVal b As Bus)
        Me.New(b, String.Empty)
    End Sub

    ''' <summary>
    ''' The entity joins the bus's microgrid and takes the bus directly (no undo entry, no events);
    ''' it is not added to any of the bus's collections.
    ''' </summary>
    Public Sub New(ByVal b As Bus, ByVal name As String)
        MyBase.New(b?.Microgrid, name)
        myBus = b
    End Sub

    ''' <summary>
    ''' Copies <paramref name="copy"/> onto <paramref name="forBus"/> and that bus's microgrid.
    ''' </summary>
    Public Sub New(ByVal copy As SpecifiedUnreliableBusNodeEntity(Of SpecT), ByVal forBus As Bus, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, If(forBus?.Microgrid, copy.Microgrid), copyUID)
        myBus = forBus
    End Sub

    ''' <summary>Clone constructor</summary>
    Public Sub New(ByVal copy As SpecifiedUnreliableBusNodeEntity(Of SpecT), Optional ByVal copyUID As Boolean = False)
        ' The copy takes the same bus as the source, and copyUID is passed through unchanged.
        Me.New(copy, copy.Bus, copyUID)
    End Sub

End Class
