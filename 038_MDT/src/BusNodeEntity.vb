' Ties a microgrid node to one bus and keeps that link consistent through edits, validation and
' file loading. Bus changes go through the undo manager, which is handed this class's four bus
' events. A handler on the change event then moves the entity into the new bus's microgrid. Saving
' writes only the bus GUID, and loading parks it in a pending record until ResolveAllReferences
' finds the bus, so references must be resolved after the microgrid's busses and design options
' exist. Connectivity errors come from three log prototypes that the shared constructor builds.
Imports System.Reflection
Imports Common
Imports Common.Collections
Imports Common.Tuples
Imports Common.Data
Imports Common.Logging
Imports Common.Serialization
Imports Common.Exceptions
Imports Common.Entities
Imports Common.Identified
Imports Common.DataManagement
Imports Common.Undoing
Imports Common.Api
Imports Common.Events
Imports Common.Math
Imports Common.Util
Imports Common.Time
Imports Common.Measures
Imports Common.Reflection
Imports Common.Databinding



''' <summary>
''' The base class for all bus based nodes.  Asset s that need a bus 
'''   association inherit from this.
''' </summary>
''' <remarks></remarks>
Partial Public MustInherit Class BusNodeEntity
    Inherits MicrogridNodeEntity
    Implements IBusEntity

#Region "Bus"

    ''' <summary>
    ''' The backing delegates of this event and the three below are passed to the undo manager by
    ''' the indexed Bus setter, which decides when each one is raised.
    ''' </summary>
    Public Event ChangingBus As EventHandler(Of IBusEntity, ModifyingValueEventArgs(Of Bus)) Implements IBusEntity.ChangingBus

    Public Event AfterChangingBus As EventHandler(Of IBusEntity, ModifyingValueEventArgs(Of Bus)) Implements IBusEntity.AfterChangingBus

    Public Event ChangedBus As EventHandler(Of IBusEntity, ModifiedValueWithUndoEventArgs(Of Bus)) Implements IBusEntity.ChangedBus

    Public Event ChangeBusCanceled As EventHandler(Of IBusEntity, ModifyValueCanceledEventArgs(Of Bus)) Implements IBusEntity.ChangeBusCanceled

    ''' <summary>
    ''' Entries are keyed by integer: 0 means not connected to the assigned bus, 1 means connected
    ''' to a different bus, and 2 means connected to several busses.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer)


#End Region


    Private Const BUS_ID_TAG As String = "BusID"
    ''' <summary>
    ''' Type.EmptyTypes selects the parameterless Bus property, because a name-only lookup would be
    ''' ambiguous next to the indexed Bus overload.
    ''' </summary>
    Private ReadOnly Shared BUS_PROP As PropertyInfo = GetType(BusNodeEntity).GetProperty("Bus", Type.EmptyTypes)


#Region "Install (Public MustOverride)"

    ''' <summary>
    ''' Installs the asset into the passed bus in the microgrid to which
    '''   the bus belongs.
    ''' </summary>
    ''' <param name="into"></param>
    ''' <remarks></remarks>
    Public Overloads MustOverride Sub Install(ByVal into As Bus, Optional ByVal undos As IUndoPack = Nothing) Implements IBusEntity.Install

#End Region


#Region "Clone (Public MustOverride)"

    ''' <summary>
    ''' Bus entities can only be cloned through this overload; the microgrid overload below always
    ''' throws.
    ''' </summary>
    Public Overloads MustOverride Function Clone(ByVal forMG As Bus, Optional ByVal copyUID As Boolean = False) As IBusEntity Implements IBusEntity.Clone

#End Region


#Region "Bus (Bus) maps to Bus (Bus)"

    ''' <summary>
    ''' Constructors and ResolveAllReferences write this field directly, which skips the undo record
    ''' and all change events.
    ''' </summary>
    Protected WithEvents myBus As Bus

    Public Property Bus As Bus Implements IBusEntity.Bus
        Get
            Return myBus
        End Get
        Set(ByVal b As Bus)
            ' Each plain assignment gets its own new undo pack, so callers that need to group
            ' several changes should use the indexed form.
            Dim undos As New UndoPack("")
            Bus(undos) = b
        End Set
    End Property

    Public WriteOnly Property Bus(ByVal undos As IUndoPack) As Bus Implements IBusEntity.Bus
        Set(ByVal b As Bus)
            ' Assigning the bus that is already set is a no-op, so no events are raised and no
            ' undo step is recorded.
            If Object.ReferenceEquals(b, Me.Bus) = False Then
                UndoManager.ExecuteUndoablePropertyChange(Of IBusEntity, Bus)(Me, StringID, "Bus", myBus, b, ChangingBusEvent, AfterChangingBusEvent, ChangedBusEvent, ChangeBusCanceledEvent, AddressOf MyBase.RaisePropertyChanged, BUS_PROP, "Bus", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Bus)("bus", TypeName, Me.Bus, b), undos, Nothing, True)
            End If
        End Set
    End Property


#End Region

    Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry, Optional ByVal sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)

        ' When there is no bus, the null-conditional passes Nothing instead of an ID.
        pe.AddSubProperty("Bus", Bus?.StringID, "Location", "", Nothing, Nothing, Nothing)
    End Sub

    Public Overrides ReadOnly Property TestCanBeConnectedToByPath(ByVal other As IMicrogridNode) As Log
        Get
            TestCanBeConnectedToByPath = MyBase.TestCanBeConnectedToByPath(other)
            ' This is added on top of whatever the base check logged, whenever the other node is
            ' also a bus entity.
            If TypeOf (other) Is IBusEntity Then TestCanBeConnectedToByPath.AddEntry(LogCategories.Error, "Bus assets cannot e directly connected to one another by paths.  " & Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()) & " and " & Common.Entities.UtilFuncs.GetTypeAndIDString(other) & " cannot be connected in this way.", Nothing)
        End Get
    End Property




#Region "Logging"

    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Overloads Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        Entity.RegisterAllLogEntries(Of String)(reg)
        LOGENTMGR.RegisterAllEntries(Of String)(reg)
    End Sub

    Shared Sub New()
        LOGENTMGR = New LogEntryManager(Of Integer)(GetType(BusNodeEntity), False)

        ' Placeholders are the asset {0}, the second argument {1}, the microgrid {2} and the found
        ' bus {3}, in the argument order used by CheckIsSinglyConnected.
        LOGENTMGR.Prototype(1) = MakePrototype(LogCategories.Error, "{0} of {2}/{1} is connected by paths to {3} which is the wrong bus.", "It is possible to create connections that attach an item to a bus to which it is not assigned.  This will cause errors in the simulation.", New String() {"The type and name of this asset.", "The type and name of the owner of this asset.", "The type and name of the microgrid owner of this asset.", "The type and name of the wrongly connected bus."})
        LOGENTMGR.Prototype(0) = MakePrototype(LogCategories.Error, "{0} of {2}/{1} is not connected to its bus by paths.", "Tracing the graph of the asset indicates that the asset cannot be reached from its assigned bus.", New String() {"The type and name of this asset.", "The type and name of the owner of this asset.", "The type and name of the microgrid owner of this asset."})
        LOGENTMGR.Prototype(2) = MakePrototype(LogCategories.Error, "{0} of {2}/{1} is connected by paths to multiple busses.  Only 1 is allowed.", "It is possible to create connections that attach a bus specific item to more than one bus.  This will cause errors in the simulation.", New String() {"The type and name of this asset.", "The type and name of the owner of this asset.", "The type and name of the microgrid owner of this asset."})

        LOGENTMGR.AssertEntityType(GetType(BusNodeEntity))
    End Sub

    Public Overridable Function CheckIsSinglyConnected(Optional ByVal errLog As Log = Nothing) As Log Implements IBusEntity.CheckIsSinglyConnected
        ValidateLog(errLog)
        ' Collects every bus reachable from this entity by paths; the result decides which of the
        ' three entries is logged.
        Dim busses As Common.Collections.IReadOnlyCollection(Of Bus) = UtilFuncs.FindAllConnectedBusses(Of BusNodeEntity)(Me, True, True)

        ' Finding no bus is an error only when a bus is assigned; an entity with no bus and no
        ' connections logs nothing.
        If busses.Count = 0 AndAlso myBus IsNot Nothing Then


            LOGENTMGR.AddEntryIf(0, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()), Common.Util.UtilFuncs.FirstCharUpper(myBus.GetTypeAndIDString()), Common.Util.UtilFuncs.FirstCharUpper(myMicrogrid.GetTypeAndIDString()))
        ElseIf busses.Count = 1 AndAlso busses.First IsNot Bus Then


            ' Reached when exactly one bus is found but it is not the same object as the assigned
            ' bus, which includes having no assigned bus; a missing bus is printed as an empty
            ' string.
            LOGENTMGR.AddEntryIf(1, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()), Common.Util.UtilFuncs.FirstCharUpper(If(myBus?.GetTypeAndIDString(), String.Empty)), Common.Util.UtilFuncs.FirstCharUpper(myMicrogrid.GetTypeAndIDString()), busses.First.GetTypeAndIDString())
        ElseIf busses.Count > 1 Then
            ' More than one reachable bus is logged whether or not one of them is the assigned
            ' bus, and only the first bus found is passed.
            LOGENTMGR.AddEntryIf(2, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()), Common.Util.UtilFuncs.FirstCharUpper(If(myBus?.GetTypeAndIDString(), String.Empty)), Common.Util.UtilFuncs.FirstCharUpper(myMicrogrid.GetTypeAndIDString()), busses.First.GetTypeAndIDString())
        End If

        Return errLog
    End Function


#End Region


#Region "Clone (MustOverride)"

    Public Overrides Overloads Function Clone(ByVal forMG As Microgrid, Optional ByVal copyUID As Boolean = False) As IMicrogridEntity
        ' Cloning needs a bus, so this microgrid-only overload always throws.
        Throw New ApplicationError("A BusEntity cannot be cloned without a bus.")
    End Function

#End Region


#Region "Verification"

    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        ' The connectivity check and the ownership check both add to the log, which is kept from
        ' their return values.
        errLog = CheckIsSinglyConnected(errLog)
        ' The ownership check runs after the connectivity check and appends to the same log.
        errLog = CheckIsOwned(errLog)

        Return errLog
    End Function


#End Region


#Region "Serialization"


    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)


        ' An entity with no bus is saved as Guid.Empty.
        into.AddGuid(BUS_ID_TAG, If(myBus Is Nothing, Guid.Empty, myBus.GUID))

        Return errLog
    End Function

    ''' <summary>
    ''' Holds the saved bus GUID between Deserialize and ResolveAllReferences.
    ''' </summary>
    Private Class ResolveData
        Public Sub New()
            BusID = Guid.Empty
        End Sub
        Public Property BusID As Guid
    End Class

    Private _resDat As ResolveData = Nothing
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' Only the GUID is read here, and myBus is left unchanged until references are resolved.
        _resDat = New ResolveData With {.BusID = from.ExtractGuid(BUS_ID_TAG, StringID)}
        Return errLog
    End Function

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        If _resDat IsNot Nothing Then
            ' A bus that is already set wins over the saved ID, and the pending record is dropped.
            If myBus IsNot Nothing Then
                _resDat = Nothing
                Return
            End If
            ' TryGetItem fills myBus directly when the microgrid's main bus collection holds the
            ' GUID. Otherwise each design option's bus options are searched. If nothing matches,
            ' the pending record stays so a later call can try again.
            If myMicrogrid.Busses.TryGetItem(_resDat.BusID, myBus) = False Then
                For Each pio In myMicrogrid.DesignOptions
                    For Each busOpt In pio.BusOptions
                        If busOpt.Bus IsNot Nothing AndAlso busOpt.Bus.GUID = _resDat.BusID Then
                            myBus = busOpt.Bus
                            _resDat = Nothing
                            Return
                        End If
                    Next
                Next
            Else
                ' Found in the main collection, so nothing is left pending.
                _resDat = Nothing
            End If
        End If
    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        ' Adds no bus check of its own, so an ID that is still pending is not reported here.
        Return errLog
    End Function

#End Region


#Region "Helper Functions"

    ''' <summary>
    ''' Returns True when the entity's bus is not in the microgrid's main bus collection, for
    ''' example a design-option bus. If the bus is in the main collection, it returns True only when
    ''' masterList lacks the entity.
    ''' </summary>
    Protected Shared Function TestInComplexOption(Of BNET As BusNodeEntity)(ByVal gen As BNET, ByVal masterList As IReadOnlyKeyedCollection(Of Guid, BNET)) As Boolean
        If gen.Microgrid.Busses.Contains(CType(gen, BusNodeEntity).Bus) = False Then
            Return True
        Else
            Return masterList.Contains(gen) = False
        End If
    End Function

#End Region


    Private Sub me_ChangedBus(sender As IBusEntity, args As ModifiedValueWithUndoEventArgs(Of Bus)) Handles Me.ChangedBus
        ' Follows a bus change by moving the entity to the new bus's microgrid under the same undo
        ' pack, so one undo reverts both changes; clearing the bus sets the microgrid to Nothing.
        Microgrid(args.UndoPack) = args.NewValue?.Microgrid
    End Sub

    Public Sub New(forMG As Microgrid)
        MyBase.New(forMG)
    End Sub

    Public Sub New(forBus As Bus)
        Me.New(forBus, String.Empty)
    End Sub

    ''' <summary>
    ''' The entity joins the bus's microgrid; it is not added to any of the bus's collections.
    ''' </summary>
    Public Sub New(forBus As Bus, name As String)
        ' With a null bus the entity gets a Nothing microgrid.
        MyBase.New(forBus?.Microgrid, name)
        ' Joining a bus here raises no change events and records no undo step.
        myBus = forBus
    End Sub

    Public Sub New(copy As BusNodeEntity, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
        ' The copy refers to the same bus object as the original rather than to a cloned bus.
        myBus = copy.myBus
    End Sub


End Class
