Imports System.ComponentModel
Imports System.Reflection

Imports Common
Imports Common.Collections
Imports Common.CompilerServices
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Structures
Imports Common.Undoing
Imports Common.Util
Imports Common.Values

Imports DRANONO

#Region "UninterruptiblePowerSupply"
''' <summary>
''' An uninterruptible power supply (UPS) instance.
''' </summary>
''' <remarks></remarks>
<TypeName("uninterruptible power supply")>
Public Class UninterruptiblePowerSupply : Inherits SpecifiedUnreliableFragileBusNodeEntity(Of UPSSpec) : Implements IGridComponent

#Region "Shared"


    ''' <summary>
    ''' Contains the info to resolve references to load sections during deserialization.
    ''' </summary>
    ''' <remarks></remarks>
    Private Class ResolveData

#Region "Properties"


        ''' <summary>
        ''' Guid.Empty means no load section is waiting to be resolved.
        ''' </summary>
        Public Property LoadSectID As Guid

#End Region

    End Class

    ''' <summary>
    ''' Two properties are named LoadSection, the plain one and the default one indexed by an
    ''' undo pack. Passing Type.EmptyTypes picks the one without parameters; looking up by name
    ''' alone would throw AmbiguousMatchException.
    ''' </summary>
    Private Shared ReadOnly LS_PROP As PropertyInfo = GetType(UninterruptiblePowerSupply).GetProperty("LoadSection",
                                                                                                      Type.EmptyTypes)

    ''' <summary>
    ''' Identifiers for particular reference constraint problems encountered by an instance of this class.
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum ERRS
        ''' <summary>
        ''' These values are the keys of the log entry prototypes set up in the shared
        ''' constructor, so every value here needs a prototype there.
        ''' </summary>
        NO_LOAD_SECTION = 0
        UNRESOLVED_LOAD_SECT = 1
        LOAD_SECT_NOT_CONNECTED = 2
        UNOWNED = 3
    End Enum

    ''' <summary>
    ''' Manages log entry prototypes for this type.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(UninterruptiblePowerSupply), False)

    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.NO_LOAD_SECTION) =
            MakePrototype(LogCategories.Error Or LogCategories.Error,
                          "{0} of {1} does not have an assigned load section.",
                          "UPSs must be targeted at specific sections of load and a section has not been assigned to this one.",
                          New String() {"The type and name of this UPS.",
                                        "The type and name of the owner of this UPS."})

        ' The placeholders are filled in argument order: this UPS, its bus, its microgrid,
        ' then the missing ID. The message prints {2}/{1}, giving microgrid/bus.
        LOGENTMGR.Prototype(ERRS.UNRESOLVED_LOAD_SECT) =
            MakePrototype(LogCategories.Error,
                          "{0} of {2}/{1} was unable to resolve the associated load section.  The load section ID not found is {3}.",
                          "This issue can only be the result of a bug in the application.  Unfortunately, beyond the unique identifier, no other information about the unresolved load section is available.  Please contact the developers with this issue.  In the meantime, you will have to reassign the load section to this UPS.",
                          New String() {"The type and name of this UPS.",
                                        "The type and name of the owner of this UPS.",
                                        "The type and name of the microgrid owner of this UPS.",
                                        "The unique identifier of the load section that cannot be found."})

        LOGENTMGR.Prototype(ERRS.LOAD_SECT_NOT_CONNECTED) =
            MakePrototype(LogCategories.Error Or LogCategories.Error,
                          "{0} of {1} is not connected to its load section ({2}) by a path.",
                          "The UPSs is targeted at a load but not connected to it.  This can happen when a UPS's load section is reassigned without updating or recreating the line connections etc. to form new paths.",
                          New String() {"The type and name of this UPS.",
                                        "The type and name of the owner of this UPS.",
                                        "The name of the assigned load section for this UPS."})

        LOGENTMGR.Prototype(ERRS.UNOWNED) =
            MakePrototype(LogCategories.Error Or LogCategories.Error,
                          "{0} is not part of a bus or a bus design option.",
                          "This can happen when a UPS is created but not explicitly added to a bus or bus design option.",
                          New String() {"The type and name of the this UPS."})

        ' Runs after all prototypes are assigned, so it checks the complete set.
        LOGENTMGR.AssertEntityType(GetType(UninterruptiblePowerSupply))
    End Sub

#End Region

#Region "Construction"

    ''' <summary>
    ''' Create an empty UPS for the indicated microgrid.
    ''' </summary>
    ''' <param name="forMG">The microgrid into whose design this will be placed.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal forMG As Microgrid)
        MyBase.New(forMG)

        ' A new UPS starts with the null specification as its baseline rather than Nothing.
        BaselineSpecification = Driver.INSTANCE.NullUPSSpec
    End Sub

    ''' <summary>
    ''' Create an empty UPS for the indicated bus.
    ''' </summary>
    ''' <param name="forBus">The bus of this UPS.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal forBus As Bus)
        Me.New(forBus, String.Empty)
    End Sub

    ''' <summary>
    ''' Create an empty UPS for the indicated bus and with the given name.
    ''' </summary>
    ''' <param name="forBus">The bus of this UPS.</param>
    ''' <param name="name">The name to give the new UPS.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal forBus As Bus,
                   ByVal name As String)
        MyBase.New(forBus, name)

        BaselineSpecification = Driver.INSTANCE.NullUPSSpec
    End Sub

    ''' <summary>
    ''' Copy constructor for a UPS.
    ''' </summary>
    ''' <param name="copy">the UPS to copy</param>
    ''' <param name="copyUID">true to copy GUID, false to get a new one</param>
    Public Sub New(ByVal copy As UninterruptiblePowerSupply, Optional ByVal copyUID As Boolean = False)
        Me.New(copy, copy.Bus, copyUID)
    End Sub

    ''' <summary>
    ''' Copy constructor for a UPS that will be owned by a specified bus.
    ''' </summary>
    ''' <param name="copy">the UPS to copy</param>
    ''' <param name="forBus">the bus of the UPS</param>
    ''' <param name="copyUID">true to copy GUID, false to get a new one</param>
    Public Sub New(ByVal copy As UninterruptiblePowerSupply,
                   ByVal forBus As Bus,
                   Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, forBus, copyUID)


        ' A copy placed on a different bus must not keep a reference to a load section of the
        ' source bus. Only the GUID is kept, and ResolveAllReferences looks it up among this
        ' bus's sections. The early Return leaves myLoadSect as Nothing until then.
        If ((forBus IsNot copy.Bus) AndAlso
            (copy.LoadSection IsNot Nothing)) Then
            _resDat = New ResolveData With {.LoadSectID = copy.LoadSection.GUID}
            Return
        End If
        ' Same bus, or no load section: the copy shares the source's load section reference.
        myLoadSect = copy.LoadSection
    End Sub

#End Region

#Region "Properties"


    Protected WithEvents myDriver As Driver = Driver.INSTANCE

    Protected WithEvents myLoadSect As ILoadSection

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

    Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry,
                                             Optional ByVal sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)

        ' Shows an empty string when no load section is assigned.
        pe.AddSubProperty _
        _
("Load Section",
                          If(LoadSection Is Nothing,
                             String.Empty,
                             LoadSection.StringID),
                          "Basic Properties")

        Dim co As IComplexOption = ComplexOption

        If (co IsNot Nothing) Then _
pe.AddSubProperty("Complex Option", co.StringID, "Basic Properties")
        'yes this pattern is a little weird, but using with prop seems even worse, would require a Dim...
        Dim br As BusRealization = sr?(Microgrid)?.BusRealization(Bus)

        ' Realized specification and statistics are listed only when the site realization
        ' contains this microgrid and a realization for this bus.
        If (br IsNot Nothing) Then
            Dim spec As UPSSpec = br.UPSSpecification(Me)

            Dim stats As BatteryStatistics = br.UPSStatistics(Me)

            If (stats IsNot Nothing) Then _
    stats.LoadPropertyEntries(pe,
                              sr,
                              Me,
                              spec)


        End If
    End Sub

    ''' <summary>
    ''' Gets the chosen specification for this instance in the given site
    ''' realization.
    ''' </summary>
    ''' <param name="fromSR">The site realization from which this instance's chosen
    ''' specification should be drawn.  Could be Nothing</param>
    ''' <returns>The chosen spec for this instance in the given site
    ''' realization, or Nothing if it cannot be determined.</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetChosenSpecification(ByVal fromSR As SiteRealization) As UPSSpec
        ' Returns Nothing when fromSR is Nothing, or when it has no realization for this
        ' microgrid or bus.
        Dim br As BusRealization = fromSR?(Microgrid)?.BusRealization(Bus)

        Return br?.UPSSpecification(Me)
    End Function

    Public Overrides ReadOnly Property MinConnections As Integer
        Get
            Return 2
        End Get
    End Property

    Public Overrides ReadOnly Property NullSpecification As Specification
        Get
            Return Driver.INSTANCE.NullUPSSpec
        End Get
    End Property

    Public Overrides ReadOnly Property AllSpecifications As IEnumerable(Of Specification)
        Get
            Return Driver.INSTANCE.UninterruptiblePowerSupplySpecifications
        End Get
    End Property


    ''' <summary>
    ''' Gets whether this UPS is part of a complex option.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
        Get
            Return ComplexOption IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets the complex option to which this UPS belongs.  May be Nothing.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
        Get
            Return FindBusEntityComplexOption(Me,
                                              Function(bdo) bdo.UninterruptiblePowerSupplies)
        End Get
    End Property

    Public Event ChangingLoadSection As EventHandler(Of UninterruptiblePowerSupply, ModifyingValueEventArgs(Of ILoadSection))

    Public Event AfterChangingLoadSection As EventHandler(Of UninterruptiblePowerSupply, ModifyingValueEventArgs(Of ILoadSection))

    Public Event ChangedLoadSection As EventHandler(Of UninterruptiblePowerSupply, ModifiedValueWithUndoEventArgs(Of ILoadSection))

    Public Event ChangeLoadSectionCanceled As EventHandler(Of UninterruptiblePowerSupply, ModifyValueCanceledEventArgs(Of ILoadSection))

    Private Const LOAD_SECT_ID_TAG As String = "LoadSectionID"

    ''' <summary>
    ''' Gets or set the load section to which this UPS provides power.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <EventAffiliatedValue, Description("The load section to which this UPS provides power on its bus.")>
    Public Property LoadSection As ILoadSection
        Get
            Return myLoadSect
        End Get
        Set
            ' Plain assignment goes through the indexed setter with a fresh undo pack, so it
            ' is still recorded for undo and raises the change events.
            LoadSection(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property [LoadSection](ByVal undos As IUndoPack) As ILoadSection
        Set(ByVal value As ILoadSection)
            ' The comparison is by reference. Assigning the current object records no undo
            ' step and raises no events.
            If (value Is myLoadSect) Then _
Return

            ' ResetLoadSection is the action used to apply the value, so redo and undo set the
            ' field directly without coming back through this setter. The description is built
            ' from the current LoadSection before the change.
            UndoManager.ExecuteUndoablePropertyChange _
            (Of UninterruptiblePowerSupply,
                ILoadSection)(Me,
                              StringID,
                              "LoadSection",
                              myLoadSect,
                              value,
                              Sub(v) ResetLoadSection(v),
                              ChangingLoadSectionEvent,
                              AfterChangingLoadSectionEvent,
                              ChangedLoadSectionEvent,
                              ChangeLoadSectionCanceledEvent,
                              Sub(s) RaisePropertyChanged(s),
                              LS_PROP,
                              "load section change",
                              Common.Entities.UtilFuncs.BuildChangeDescription(Of ILoadSection)("Load Section",
                                                                                                Me,
                                                                                                LoadSection,
                                                                                                value),
                              undos,
                              Nothing,
                              True)

        End Set
    End Property

    Public Shared ReadOnly Property LoadSectionDescription As String
        Get
            Return GetDisplayValue(GetType(UninterruptiblePowerSupply), "LoadSection")
        End Get
    End Property

#End Region

    Public Overrides Function MakeTechnologyOption() As ModelTechnologyOption
        ' With fewer than two specifications there is nothing to choose between, so no option
        ' is offered.
        If (Specifications.Count < 2) Then Return Nothing

        Dim mto As New UPSOption(myMicrogrid,
                                 Me)

        ' The option is conditioned before its suboptions are added, one suboption per
        ' specification.
        ConditionTechnologyOption(mto)

        MakeAllSuboptions(mto)

        Return mto
    End Function

    Public Overridable Function CheckHasLoadSection(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If (myLoadSect Is Nothing) Then _
LOGENTMGR.AddEntryIf(ERRS.NO_LOAD_SECTION,
                     errLog,
                     Me,
                     Driver.LogEntryRegistry,
                     FirstCharUpper(GetTypeAndIDString),
                     FirstCharUpper(Microgrid.GetTypeAndIDString))


        Return errLog
    End Function

    Public Overridable Function CheckIsConnectedToLoadSection(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' A missing load section is reported by CheckHasLoadSection, so it is not also
        ' reported here as unconnected.
        If (myLoadSect Is Nothing) Then Return errLog

        ' Both an empty path set and Nothing count as not connected.
        If _
            IsNullOrEmpty(FindAllPaths(Of UninterruptiblePowerSupply,
                ILoadSection)(Me,
                              myLoadSect,
                              Microgrid.BuildAllPaths)) _
            Then _
LOGENTMGR.AddEntryIf(ERRS.LOAD_SECT_NOT_CONNECTED,
                     errLog,
                     Me,
                     Driver.LogEntryRegistry,
                     FirstCharUpper(GetTypeAndIDString),
                     FirstCharUpper(Microgrid.GetTypeAndIDString),
                     myLoadSect.StringID)


        Return errLog
    End Function

    Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)

        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        SpecifiedUnreliableFragileBusNodeEntity(Of UPSSpec).RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    Public Overrides Function CheckIsOwned(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' A UPS inside a complex option is owned by that option, so bus membership is not
        ' checked.
        If (IsInComplexOption) Then Return errLog

        ' Owned only if the bus's UPS collection holds this UPS's GUID. Having a Bus reference
        ' alone is not enough.
        If ((Bus IsNot Nothing) AndAlso
            Bus.UninterruptiblePowerSupplies.ContainsKey(GUID)) Then _
Return errLog


        LOGENTMGR.AddEntryIf(ERRS.UNOWNED,
                             errLog,
                             Me,
                             Driver.LogEntryRegistry,
                             FirstCharUpper(GetTypeAndIDString))


        Return errLog
    End Function

    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)
        ' Both checks write into the log returned by the base check; their own return values
        ' are not used.
        CheckHasLoadSection(errLog)
        CheckIsConnectedToLoadSection(errLog)

        Return errLog
    End Function


    ''' <summary>
    ''' Installs a given uninterruptible power supply into a given bus design option.  As part of the installation
    ''' process, checks will be made to ensure that this UPS does not have an existing owner.  Fails otherwise.
    ''' </summary>
    ''' <param name="into">The bus design option into which this UPS 
    ''' is to be installed.  A failure will occur if this parameter is set to Nothing or to a bus
    ''' design option to which this UPS already belongs.</param>
    ''' <param name="undos">Undo pack to accept undo changes (optional).  Set to Nothing to accept this change for undo immediately
    ''' (automatically adds an undo pack to this undo manager.</param>
    ''' <remarks></remarks>
    Public Overrides Sub Install(ByVal into As Bus, Optional ByVal undos As IUndoPack = Nothing)
        InstallBusEntity(Of UninterruptiblePowerSupply)(Me,
                                                        into,
                                                        Function(b) b.UninterruptiblePowerSupplies,
                                                        undos)
    End Sub

    ''' <summary>
    ''' Installs a given uninterruptible power supply into a given microgrid.  As part of the installation
    ''' process, checks will be made to ensure that this UPS does not have an existing owner.  Fails otherwise.
    ''' </summary>
    ''' <param name="into">The microgrid into which this UPS 
    ''' is to be installed.  A failure will occur if this parameter is set to Nothing or to a microgrid
    ''' to which this UPS already belongs.</param>
    ''' <param name="undos">Undo pack to accept undo changes (optional).  Set to Nothing to accept this change for undo immediately
    ''' (automatically adds an undo pack to this undo manager.</param>
    ''' <remarks></remarks>
    Public Overrides Sub Install(ByVal into As Microgrid, Optional ByVal undos As IUndoPack = Nothing)
        InstallBusEntity(Me, into, "Uninterruptible Power Supply", undos)
    End Sub

    Public Overrides Sub Install(ByVal into As Site, Optional ByVal undos As IUndoPack = Nothing)
        InstallMicrogridEntity(Me, into, "Uninterruptible Power Supply", undos)
    End Sub

#Region "Copying/Conversion"


    ''' <summary>
    ''' The clone stays on this UPS's bus, so it shares the load section reference.
    ''' </summary>
    Public Overloads Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity   'ICloneable.Clone, Entity.Clone
        Return New UninterruptiblePowerSupply(Me, copyUID)
    End Function

    ''' <summary>
    ''' Creates a clone of this UPS that will be owned by a given bus.
    ''' </summary>
    ''' <param name="forBus"></param>
    ''' <param name="copyUID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone(ByVal forBus As Bus, Optional ByVal copyUID As Boolean = False) _
    As IBusEntity
        Return New UninterruptiblePowerSupply(Me, forBus, copyUID)
    End Function


#End Region


#Region "Equality and Comparison"

    ''' <summary>
    ''' Delegates to the = operator, so the load section is compared by GUID.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If (obj Is Me) Then Return True

        Dim uo As UninterruptiblePowerSupply = TryCast(obj, UninterruptiblePowerSupply)

        Return ((Not (uo Is Nothing)) AndAlso
                (Me = uo))
    End Function

    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If (other Is Me) Then Return True

        Dim uo As UninterruptiblePowerSupply = TryCast(other, UninterruptiblePowerSupply)

        If (uo Is Nothing) Then Return False
        If (Not MyBase.Equals(other, idMap)) Then Return False

        ' Unlike the = operator, the load sections are compared through the GUID map.
        Return Common.Entities.UtilFuncs.EqualsMaybeNull(myLoadSect,
                               uo.myLoadSect,
                               idMap)
    End Function

    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If (other Is Me) Then Return True

        Dim uo As UninterruptiblePowerSupply = TryCast(other, UninterruptiblePowerSupply)

        If (uo Is Nothing) Then Return False
        If (Not MyBase.NonGUIDEquals(other)) Then Return False

        Return NonGUIDEqualsMaybeNull(myLoadSect,
                                      uo.myLoadSect)
    End Function

    Public Overloads Shared Operator =(ByVal o1 As UninterruptiblePowerSupply,
                                       ByVal o2 As UninterruptiblePowerSupply) As Boolean
        ' The casts make the base type's = operator apply instead of this one, which would
        ' recurse. The load section is then compared by GUID only.
        Return _
            (CType(o1,
                   SpecifiedUnreliableFragileSiteNodeEntity(Of UPSSpec)) =
             CType(o2,
                   SpecifiedUnreliableFragileSiteNodeEntity(Of UPSSpec))) AndAlso
             GUIDEqualsMaybeNull(o1.myLoadSect,
                                 o2.myLoadSect)
    End Operator


    Public Overloads Shared Operator <>(ByVal o1 As UninterruptiblePowerSupply,
                                        ByVal o2 As UninterruptiblePowerSupply) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region


#Region "Serialization and Deserialization"

    Public Overrides Function Serialize(ByVal typeTag As Object,
                                        ByVal into As IOutputArchiveNode,
                                        ByVal forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Guid.Empty is written when there is no load section. On load, Deserialize defaults
        ' to Guid.Empty and ResolveAllReferences treats it as no assignment.
        into.AddGuid(LOAD_SECT_ID_TAG,
                     If(myLoadSect Is Nothing, Guid.Empty, myLoadSect.GUID))

        Return errLog
    End Function

    Private _resDat As ResolveData = Nothing

    Public Overrides Function Deserialize(ByVal typeTag As Object,
                                          ByVal from As IInputArchiveNode,
                                          ByVal forAppVersion As Version,
                                          Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' Only the ID is read here. The load section object is looked up later, in
        ' ResolveAllReferences.
        _resDat = New ResolveData With _
        _
{.LoadSectID = from.ExtractGuid(LOAD_SECT_ID_TAG, Guid.Empty, errLog, StringID, "No Load Section Assigned")}

        Return errLog
    End Function

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ResolveSpecificationReferences(Driver.INSTANCE.UninterruptiblePowerSupplySpecifications)

        ' Without a microgrid nothing is looked up. A non-empty ID then stays pending and is
        ' reported by VerifyAllReferencesResolved.
        If ((_resDat Is Nothing) OrElse
            (myMicrogrid Is Nothing)) Then _
Return

        If (_resDat.LoadSectID <> Guid.Empty) Then
            ' When the bus is part of a microgrid design option, both the collection searched
            ' and the ID mapping come from that option instead of the bus.
            Dim mopt As MicrogridDesignOption = TryCast(myBus.ComplexOption,
                                                        MicrogridDesignOption)

            Dim locker As IReadOnlyKeyedCollection(Of Guid,
                                                      ILoadSection) =
                    If(mopt Is Nothing,
                       myBus.LoadSections,
                       mopt.LoadSections)

            ' The stored ID is passed through ResolveID first, and only the mapped ID is
            ' looked up.
            Dim resolvedSectId As Guid = If(mopt Is Nothing,
                                            myBus.ResolveID(_resDat.LoadSectID),
                                            mopt.BusOptions(myBus).ResolveID(_resDat.LoadSectID))

            ' On success the field is set directly, raising no change event and recording no
            ' undo step. The pending ID is cleared so the later check stays quiet.
            If (locker.TryGetItem(resolvedSectId,
                                  myLoadSect)) Then _
    _resDat.LoadSectID = Guid.Empty


        End If

        ' Drops the pending data only when nothing is left to resolve. A remaining ID marks a
        ' failed lookup.
        If (_resDat.LoadSectID = Guid.Empty) Then _
_resDat = Nothing
    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        If (_resDat Is Nothing) Then Return errLog

        ' Only an ID still pending after resolution is reported as unresolved.
        If (_resDat.LoadSectID <> Guid.Empty) Then _
LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_LOAD_SECT,
                     errLog,
                     Me,
                     Driver.LogEntryRegistry,
                     FirstCharUpper(GetTypeAndIDString),
                     FirstCharUpper(myBus.GetTypeAndIDString),
                     FirstCharUpper(Microgrid.GetTypeAndIDString),
                     _resDat.LoadSectID.ToString)


        Return errLog
    End Function

#End Region

#Region "Change Propagation"

    ''' <summary>
    ''' Sets the field with no undo record and no events. The undoable LoadSection setter uses
    ''' this to apply a value.
    ''' </summary>
    Public Sub ResetLoadSection(ByVal sect As ILoadSection)
        myLoadSect = sect
    End Sub

#End Region

#Region "Event Processing"

    ''' <summary>
    ''' The specification is removed from this UPS under the driver's undo pack. A baseline that
    ''' was the removed one falls back to the null specification under the same pack, so one
    ''' undo restores both.
    ''' </summary>
    Private Sub myDriver_RemovedUPSSpecification(ByVal sender As Driver,
                                                 ByVal args As ModifiedListWithUndoEventArgs(Of UPSSpec)) _
    Handles myDriver.RemovedUninterruptiblePowerSupplySpecification
        Specifications.Remove(args.Item,
                              args.UndoPack)

        If (args.Item Is BaselineSpecification) Then _
BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullUPSSpec
    End Sub

    ''' <summary>
    ''' Reacts only when the removed section is this UPS's own, matched by GUID. It is cleared
    ''' under the event's undo pack, so undoing the removal restores the assignment too.
    ''' </summary>
    Public Sub myBus_RemovedLoadSection(ByVal sender As Bus,
                                        ByVal args As ModifiedListWithUndoEventArgs(Of ILoadSection)) _
    Handles myBus.RemovedLoadSection
        If ((myLoadSect Is Nothing) OrElse
            (Not args.Item.GUIDEquals(myLoadSect))) Then _
Return

        LoadSection(args.UndoPack) = Nothing
    End Sub

#End Region

#Region "Technology Option"

    ''' <summary>
    ''' Makes a specification suboption for each specification within the given UPS option.
    ''' </summary>
    ''' <param name="into">the UPS option into which to place the suboptions.</param>
    Private Sub MakeAllSuboptions(ByVal into As UPSOption)
        ' A Nothing option is ignored and no suboptions are made.
        If (into Is Nothing) Then Return

        For Each ups As UPSSpec In Specifications
            MakeSuboption(ups,
                          into)
        Next
    End Sub

    ''' <summary>
    ''' Makes a specification suboption and places it into the given UPS option.
    ''' </summary>
    ''' <param name="forSpec">The specification for this suboption.</param>
    ''' <param name="into">The UPS option in which to place it.</param>
    Private Sub MakeSuboption(ByVal forSpec As UPSSpec,
                              ByVal into As UPSOption)
        If (into Is Nothing) Then Return

        into.ModelSuboptions.Add(New UPSSpecSuboption(into,
                                                      myMicrogrid,
                                                      forSpec))
    End Sub

#End Region
End Class
#End Region
