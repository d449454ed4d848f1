Imports System.ComponentModel
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.DataManagement
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Serialization.Xml
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util
Imports Common.Units
Imports Common.Units.Managed

''' <summary>
''' Represents a reservoir or source of a water network.
''' </summary>
<TypeName("water reservoir")>
Public Class WaterReservoir
    Inherits SiteDataResource
    Implements IWaterNode, IGridComponent

    ''' <summary>
    ''' The numeric values are the keys under which LOGENTMGR stores the prototypes set in
    ''' Shared Sub New.
    ''' </summary>
    Private Enum ERRS As Integer
        ''' <remarks>{The type and name of this reservoir.}</remarks>
        NEGATIVE_BASE_HEAD = 0
        ''' <remarks>{The type and name of this reservoir.}</remarks>
        ZERO_BASE_HEAD = 1
    End Enum

    Protected WithEvents myWaterNet As WaterNetwork
    Private _baseHead As Double
    Protected WithEvents mySite As Site
    Private _loc As Drawing.PointF = New Drawing.PointF(-1, -1)

#Region " Constructors "

    Public Sub New(wn As WaterNetwork)
        Me.New(wn, String.Empty)
    End Sub

    Public Sub New(wn As WaterNetwork, name As String)
        MyBase.New(name)
        ' wn must not be Nothing, because its Site is read immediately.
        mySite = wn.Site
        myWaterNet = wn
    End Sub

    Public Sub New(copy As WaterReservoir, Optional copyUID As Boolean = False)
        ' The copy joins the same network as the source.
        Me.New(copy, copy.WaterNetwork, copyUID)
    End Sub

    ''' <summary>
    ''' The site and network come from forWN, not from copy. Only the head and the location are
    ''' copied, and no event handlers carry over to the new object.
    ''' </summary>
    Public Sub New(copy As WaterReservoir, forWN As WaterNetwork, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
        mySite = forWN.Site
        myWaterNet = forWN
        _baseHead = copy._baseHead
        _loc = copy._loc
    End Sub
#End Region

#Region "ChangeEvents"

    ''' <summary> The base head of this reservoir is about to change. </summary>
    Public Event ChangingBaseHead As EventHandler(Of WaterReservoir, ModifyingValueEventArgs(Of Double))
    ''' <summary> The base head of this reservoir is about to change but after ChangingBaseHead. </summary>
    Public Event AfterChangingBaseHead As EventHandler(Of WaterReservoir, ModifyingValueEventArgs(Of Double))
    ''' <summary> The base head of this reservoir has been changed. </summary>
    Public Event ChangedBaseHead As EventHandler(Of WaterReservoir, ModifiedValueWithUndoEventArgs(Of Double))
    ''' <summary> A change to the base head of this reservoir was attempted but canceled. </summary>
    Public Event ChangeBaseHeadCanceled As EventHandler(Of WaterReservoir, ModifyValueCanceledEventArgs(Of Double))

    ''' <seealso cref="IWaterEntity"/>
    Public Event ChangingWaterNetwork As EventHandler(Of IWaterEntity, ModifyingValueEventArgs(Of WaterNetwork)) _
        Implements IWaterEntity.ChangingWaterNetwork
    ''' <seealso cref="IWaterEntity"/>
    Public Event AfterChangingWaterNetwork As EventHandler(Of IWaterEntity, ModifyingValueEventArgs(Of WaterNetwork)) _
        Implements IWaterEntity.AfterChangingWaterNetwork
    ''' <seealso cref="IWaterEntity"/>
    Public Event ChangedWaterNetwork As EventHandler(Of IWaterEntity, ModifiedValueWithUndoEventArgs(Of WaterNetwork)) _
        Implements IWaterEntity.ChangedWaterNetwork
    ''' <seealso cref="IWaterEntity"/>
    Public Event ChangeWaterNetworkCanceled As EventHandler(Of IWaterEntity, ModifyValueCanceledEventArgs(Of WaterNetwork)) _
        Implements IWaterEntity.ChangeWaterNetworkCanceled

    Public Event ChangingLocation As EventHandler(Of ILocated, ModifyingValueEventArgs(Of Drawing.PointF)) _
        Implements ILocated.ChangingLocation

    Public Event AfterChangingLocation As EventHandler(Of ILocated, ModifyingValueEventArgs(Of Drawing.PointF)) _
        Implements ILocated.AfterChangingLocation

    Public Event ChangedLocation As EventHandler(Of ILocated, ModifiedValueWithUndoEventArgs(Of Drawing.PointF)) _
        Implements ILocated.ChangedLocation

    Public Event ChangeLocationCanceled As EventHandler(Of ILocated, ModifyValueCanceledEventArgs(Of Drawing.PointF)) _
        Implements ILocated.ChangeLocationCanceled

    Public Event ChangingSite As EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) _
        Implements ISiteEntity.ChangingSite

    Public Event AfterChangingSite As EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) _
        Implements ISiteEntity.AfterChangingSite

    Public Event ChangedSite As EventHandler(Of ISiteEntity, ModifiedValueWithUndoEventArgs(Of Site)) _
        Implements ISiteEntity.ChangedSite

    Public Event ChangeSiteCanceled As EventHandler(Of ISiteEntity, ModifyValueCanceledEventArgs(Of Site)) _
        Implements ISiteEntity.ChangeSiteCanceled

    Public Event OnRemoved As ISiteEntity.OnRemovedEventHandler Implements ISiteEntity.OnRemoved

#End Region

#Region " Properties "

    ''' <inheritdoc />
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of WaterReservoir)(Me, "Name")
        End Get
    End Property

    ''' <inheritdoc />
    Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry,
                                               Optional sr As SiteRealization = Nothing) _
        Implements ISitePropertyProvider.LoadPropertyEntries

        ' The null-conditional passes Nothing when no site is set, instead of throwing.
        pe.AddSubProperty("Site", Site?.StringID, LOC_TAG)

        Dim hPE As PropertyEntry = pe.AddSubProperty("Head")
        Dim s As New PropertyStyle("Length", "#,##0.##", HeadUnits.ToUnitString())
        LoadLoadConfigurationsPropertyEntries(Me, hPE, s)
        ' Both styles take the length unit of the network's system, so the head patterns and
        ' the base head display in the same unit.
        hPE.AddSubProperty("Base Head", BaseHead, , , PropertyEntry.MakeStyle(BaseHeadUnits))

        pe.AddSubProperty("X", Location.X, "Diagram Position")
        pe.AddSubProperty("Y", Location.Y, "Diagram Position")

    End Sub

    ''' <summary>
    ''' A reservoir node needs at least one connection.
    ''' </summary>
    Public ReadOnly Property MinConnections As Integer Implements INode.MinConnections
        Get
            Return 1
        End Get
    End Property

    Public Overridable Sub OnDeleted(undos As IUndoPack) Implements ISiteEntity.OnDeleted
        ' Handlers receive the caller's undo pack, so the same pack can hold removal-related
        ' actions that handlers record.
        RaiseEvent OnRemoved(Me, New UndoPackEventArgs(undos))
    End Sub

#Region "BaseHead"

    <EventAffiliatedValue()>
    <Description("The base head of this reservoir ({0}).")>
    Public Property BaseHead As Double
        Get
            Return _baseHead
        End Get
        Set(value As Double)
            ' Each plain assignment gets its own unnamed pack, so it becomes a separate undo
            ' step. Unlike Location, Site and WaterNetwork, this path has no equal-value
            ' short-circuit before the change call.
            BaseHead(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property BaseHead(undos As IUndoPack) As Double
        Set(value As Double)
            UndoManager.ExecuteUndoablePropertyChange(Of WaterReservoir, Double)(Me, BASE_HEAD_TAG, _baseHead, value,
                ChangingBaseHeadEvent, AfterChangingBaseHeadEvent, ChangedBaseHeadEvent, ChangeBaseHeadCanceledEvent,
                Sub(s) RaisePropertyChanged(s), BASE_HEAD_PROP, "base head change",
                Common.Entities.UtilFuncs.BuildChangeDescription("Base Head", Me, _baseHead, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Type.EmptyTypes selects the parameterless BaseHead property rather than the
    ''' BaseHead(undos) overload. BASE_HEAD_TAG must keep matching the property name, or the
    ''' lookup returns Nothing.
    ''' </summary>
    Private Shared ReadOnly BASE_HEAD_PROP As System.Reflection.PropertyInfo =
        GetType(WaterReservoir).GetProperty(BASE_HEAD_TAG, Type.EmptyTypes)
    Private Shared ReadOnly LOGENTMGR As _
        LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(WaterReservoir), False)
    Public Shared ReadOnly Property BaseHeadDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WaterReservoir), BASE_HEAD_TAG)
        End Get
    End Property

    ''' <summary>
    ''' Checks the base head of this reservoir to ensure it meets any heuristics.
    ''' </summary>
    ''' <param name="errLog">An optional log to which any messages generated will be added.</param>
    ''' <returns>The log passed in, with any messages added to it.</returns>
    Public Overridable Function CheckBaseHead(Optional errLog As Log = Nothing) As Log
        Return TestBaseHead(_baseHead, errLog)
    End Function

    ''' <summary>
    ''' This method tests a potential base head value to see if it is questionable.
    ''' </summary>
    ''' <param name="potential">The potential base head value to check.</param>
    ''' <param name="errLog">An optional log to which any messages generated will be added.</param>
    ''' <returns>The log passed in, with any messages added to it.</returns>
    Public Overridable Function TestBaseHead(potential As Double, Optional errLog As Log = Nothing) As Log
        ' Callers should use the returned log rather than relying on the argument they passed.
        ValidateLog(errLog)
        ' Negative and zero are tested separately, so at most one entry is added per call. NaN
        ' fails both comparisons and logs nothing. The value is only reported here, never
        ' rejected.
        If potential < 0 Then
            LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_BASE_HEAD, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
        End If
        If (potential = 0) Then
            LOGENTMGR.AddEntryIf(ERRS.ZERO_BASE_HEAD, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
        End If
        Return errLog
    End Function
#End Region

#Region " IPressureNode "

    Public ReadOnly Property HeadUnits As Unit
        Get
            ' This reads through myWaterNet, so it throws while the reservoir has no network.
            ' The same holds for BaseHeadUnits and ConvertBaseHead(toSys).
            Return myWaterNet.UnitSystem.Length
        End Get
    End Property

    Public Property HeadPattern As IListWithUndo(Of Double)
        Get
            Return LoadDataList
        End Get
        Set(value As IListWithUndo(Of Double))
            LoadDataList(New UndoPack("")) = value
        End Set
    End Property
#End Region

#Region " IControllable "
    Private Shared ReadOnly ATTRIBUTES As WaterControlAttribute()

    Public ReadOnly Property ControlAttributes As IEnumerable(Of WaterControlAttribute) _
        Implements IWaterEntity.ControlAttributes
        Get
            ' Every reservoir returns the same shared array instance.
            Return ATTRIBUTES
        End Get
    End Property

    Public Overridable ReadOnly Property WNTRTypeName As String Implements IWaterEntity.WNTRTypeName
        Get
            Return "Res"
        End Get
    End Property

#End Region

#Region " Installation "
    ''' <summary>
    ''' Adds the reservoir to the network's reservoirs, renamed if its name is taken there.
    ''' </summary>
    Public Overloads Sub Install(into As WaterNetwork, Optional undos As IUndoPack = Nothing) Implements IWaterEntity.Install
        StringID = GenerateTempName(Of WaterReservoir)(StringID, 1, into.Reservoirs, True, False)
        into.Reservoirs.Add(Me, undos)
    End Sub

    ''' <summary>
    ''' A reservoir belongs to a water network, so it cannot be installed into a site directly.
    ''' </summary>
    Public Overloads Sub Install(into As Site, Optional undos As IUndoPack = Nothing) Implements ISiteEntity.Install
        Throw New Common.Exceptions.ApplicationError("A water reservoir cannot be installed into a site without a water network.")
    End Sub
#End Region

#Region " ITiedToWaterNetwork "
    ''' <inheritdoc />
    Public Overridable Overloads Function Clone(forWN As WaterNetwork, Optional copyUID As Boolean = False) _
        As IWaterEntity Implements IWaterEntity.Clone

        Return New WaterReservoir(Me, forWN, copyUID)

    End Function
#End Region

#Region " ITiedToSite "
    ''' <inheritdoc />
    Public Overridable Overloads Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity _
        Implements ISiteEntity.Clone

        Return Nothing

    End Function

    ''' <inheritdoc />
    Public Overridable ReadOnly Property IsTerminal As Boolean Implements IWaterNode.IsTerminal
        Get
            Return False
        End Get
    End Property
#End Region

    ''' <inheritdoc />
    Public Overridable ReadOnly Property IsBlank As Boolean Implements IWaterNode.IsBlank
        Get
            Return False
        End Get
    End Property

    ''' <inheritdoc />
    Public Overridable ReadOnly Property CanBeNull As Boolean Implements INullable.CanBeNull
        Get
            Return False
        End Get
    End Property

    ''' <inheritdoc />
    Public Overridable ReadOnly Property IsNull As Boolean Implements INullable.IsNull
        Get
            Return False
        End Get
    End Property

    ''' <inheritdoc />
    Public Overridable ReadOnly Property NullStatus As INullable.NullStatusEnum Implements INullable.NullStatus
        Get
            Return INullable.NullStatusEnum.CannotBeNull
        End Get
    End Property

#End Region

#Region " IEntity "
    ''' <inheritdoc />
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' The clone stays in the source's network. Use the forWN overload to move it
        ' elsewhere.
        Return New WaterReservoir(Me, copyUID)
    End Function
#End Region

#Region " Equality "
    Public Overrides Function Equals(obj As Object) As Boolean
        If (obj Is Me) Then
            Return True
        Else
            ' This delegates to the = operator, which covers the base data, the head and the
            ' location.
            Dim wr = TryCast(obj, WaterReservoir)
            Return (wr IsNot Nothing) AndAlso (Me = wr)
        End If
    End Function

    ''' <inheritdoc />
    Public Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If (other Is Me) Then Return True
        If Not (MyBase.Equals(other, idMap)) Then Return False
        Dim wr = TryCast(other, WaterReservoir)
        If (wr Is Nothing) Then Return False
        ' Doubles are compared exactly, and NaN never equals NaN. A reservoir whose head is
        ' NaN is therefore unequal to its own copy, though the reference check above still
        ' makes it equal to itself.
        Return ((_baseHead = wr._baseHead) AndAlso (_loc = wr._loc))
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If (other Is Me) Then Return True
        If Not (MyBase.NonGUIDEquals(other)) Then Return False
        Dim wr = TryCast(other, WaterReservoir)
        If wr Is Nothing Then Return False
        Return (_baseHead = wr._baseHead) AndAlso (_loc = wr._loc)
    End Function

    ''' <summary>
    ''' "o1 Is o2" also returns True when both are Nothing. The network and site are compared in
    ''' none of the equality members, so a clone made for another network still compares equal.
    ''' </summary>
    Public Overloads Shared Operator =(o1 As WaterReservoir, o2 As WaterReservoir) As Boolean
        If o1 Is o2 Then Return True
        If Not (CType(o1, SiteDataResource) = CType(o2, SiteDataResource)) Then Return False
        Return (o1._baseHead = o2._baseHead) AndAlso (o1._loc = o2._loc)
    End Operator

    Public Overloads Shared Operator <>(o1 As WaterReservoir, o2 As WaterReservoir) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region

#Region " Serializable "
    ''' <summary>
    ''' These tags are the archive keys read back by Deserialize, so renaming one stops older
    ''' saved data from loading that value.
    ''' </summary>
    Private Const BASE_HEAD_TAG As String = "BaseHead"
    Private Const LOC_TAG As String = "Location"
    Private Const WN_ID_TAG As String = "WaterNetID"

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode,
                   forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' Only the head and the location are written here. The network and site are not, so
        ' they must be attached by whoever loads the reservoir.
        into.AddDouble(BASE_HEAD_TAG, _baseHead)
        into.AddObject(LOC_TAG, _loc)
        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode,
                   forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' A missing head loads as 1.0, which passes TestBaseHead without a warning. A newly
        ' constructed reservoir instead starts at 0, which logs ZERO_BASE_HEAD.
        _baseHead = ExtractDouble(from, BASE_HEAD_TAG, 1.0R, errLog, StringID, "")
        ' The fallback matches the field initializer, so a newly built reservoir and one
        ' loaded without a stored location hold the same position.
        _loc = ExtractObject(from, LOC_TAG, New Drawing.PointF(-1, -1), errLog, StringID, "Unspecified")
        Return errLog
    End Function

    ''' <summary>
    ''' Modifies the location without checks or events.
    ''' </summary>
    ''' <param name="toVal"></param>
    ''' <remarks>This should really only be used by the undo method.</remarks>
    Protected Sub ResetLocation(toVal As Drawing.PointF)
        _loc = toVal
    End Sub
    Private Shared ReadOnly LOC_PROP As System.Reflection.PropertyInfo =
        GetType(WaterReservoir).GetProperty(LOC_TAG, Type.EmptyTypes)
    Private Shared ReadOnly SITE_PROP As System.Reflection.PropertyInfo =
        GetType(WaterReservoir).GetProperty("Site", Type.EmptyTypes)
    Private Shared ReadOnly WN_PROP As System.Reflection.PropertyInfo =
        GetType(WaterNodeEntity).GetProperty("WaterNetwork", Type.EmptyTypes)
#End Region

#Region " Logging "
    ''' <summary>
    ''' The shared field initializers for LOGENTMGR and the PropertyInfo fields run before this
    ''' body, so the prototypes can be assigned here. Every ERRS member needs a prototype set in
    ''' this block.
    ''' </summary>
    Shared Sub New()
        ' Both base-head prototypes are errors. (LogCategories are levels, not flags: Error Or
        ' Information would make the undefined category 15.)
        LOGENTMGR.Prototype(ERRS.NEGATIVE_BASE_HEAD) = MakePrototype(LogCategories.Error,
            "{0} has a negative base head value assigned.",
            "The base head of a reservoir cannot be a negative number.  Generally, it should be greater than 0.",
            {"The type and name of this reservoir."})
        LOGENTMGR.Prototype(ERRS.ZERO_BASE_HEAD) = MakePrototype(LogCategories.Error,
            "{0} has a base head value of 0.",
            "The base head of a reservoir should be greater than 0.",
            {"The type and name of this reservoir."})
        LOGENTMGR.AssertEntityType(GetType(WaterReservoir))
        ATTRIBUTES = New WaterControlAttribute() {
                New WaterControlAttribute("DEMAND", GetType(Double)),
                New WaterControlAttribute("HEAD", GetType(Double)),
                New WaterControlAttribute("PRESSURE", GetType(Double))
        }
    End Sub

    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' Base prototypes come first, then this type's two entries.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Shared methods are not overridable, so the base registration has to be called explicitly
    ''' before this type's entries are registered.
    ''' </summary>
    Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As Logging.LogEntryRegistry(Of Integer, String))
        SiteDataResource.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub
#End Region

#Region " Complex Options "

    ''' <seealso cref="IComplexOptionDatum.IsInComplexOption"/>
    Public Overridable ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
        Get
            ' ComplexOption searches the network on every call, so repeated checks repeat the
            ' search.
            Return (ComplexOption IsNot Nothing)
        End Get
    End Property

    ''' <seealso cref="IComplexOptionDatum.ComplexOption"/>
    Public Overridable ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
        Get
            Return FindWaterEntityComplexOption(Of WaterReservoir)(Me, Function(wndo) wndo.Reservoirs)
        End Get
    End Property
#End Region

#Region " Convert Units "
    ''' <summary>
    ''' This method converts all units values held by this water reservoir from one unit system to the supplied
    ''' unit system.
    ''' </summary>
    ''' <param name="fromSys">The system from which to convert the values.</param>
    ''' <param name="toSys">The system to which to convert the values.</param>
    Public Overloads Sub ConvertAllUnits(fromSys As Units.Managed.System, toSys As Units.Managed.System,
                                         Optional undos As IUndoPack = Nothing) _
        Implements IWaterEntity.ConvertAllUnits
        ' Building a single pack means the whole conversion undoes as one step. A pack passed
        ' in by the caller is used as is, so the step joins the caller's own changes.
        If (undos Is Nothing) Then _
            undos = New UndoPack("Convert all units from system " & fromSys.ToString &
                                                            " to system " & toSys.ToString & ".")
        ' The current head is assumed to be in fromSys. Passing the wrong source system
        ' converts the wrong number, and the network's own unit system is not changed here.
        BaseHead(undos) = ConvertBaseHead(fromSys, toSys)
    End Sub

    ''' <summary>
    ''' This method converts the base head for this reservoir to another value.
    ''' </summary>
    ''' <param name="toSys">The system to which the base head should be converted.</param>
    ''' <returns>A new value in the given units.</returns>
    Public Function ConvertBaseHead(toSys As Units.Managed.System) As Double
        ' The network's present unit system is taken as the source system.
        Return ConvertBaseHead(myWaterNet.UnitSystem, toSys)
    End Function

    ''' <summary>
    ''' This method converts the base head in this structure from one unit system to another.
    ''' </summary>
    ''' <param name="fromSys">The system in which this water reservoir's head is currently
    ''' expressed.</param>
    ''' <param name="toSys">The system to which the base head should be converted.</param>
    ''' <returns>A new value in the toSys.</returns>
    Public Function ConvertBaseHead(fromSys As Units.Managed.System, toSys As Units.Managed.System) As Double
        Return ConvertBaseHeadValue(BaseHead, fromSys, toSys)
    End Function

    ''' <summary>
    ''' A utility method to convert a base head value from one unit system to another.
    ''' </summary>
    ''' <param name="value">The value to convert.</param>
    ''' <param name="fromSys">The system from which to convert.</param>
    ''' <param name="toSys">The system to which to convert.</param>
    ''' <returns>A new value in toSys.</returns>
    Public Shared Function ConvertBaseHeadValue(value As Double, fromSys As Units.Managed.System, toSys As Units.Managed.System) As Double
        Return UtilFuncs.ConvertValue(value, fromSys, toSys, Function(sys) BaseHeadUnits(sys), -1)
    End Function

    Public ReadOnly Property BaseHeadUnits As Unit
        Get
            Return BaseHeadUnits(myWaterNet.UnitSystem)
        End Get
    End Property

    Public Shared ReadOnly Property BaseHeadUnits(fromSys As Units.Managed.System) As Unit
        Get
            ' The base head is a length, so its unit is the system's length unit. For example,
            ' a head of 10 is 10 of that unit.
            Return fromSys.Length
        End Get
    End Property
#End Region

#Region " IWaterNode "

    Public Shadows Property Site As Site Implements IWaterNode.Site
        Get
            Return mySite
        End Get
        Set(s As Site)
            Site(New UndoPack("")) = s
        End Set
    End Property

    Public Shadows WriteOnly Property Site(undos As IUndoPack) As Site Implements IWaterNode.Site
        Set(ns As Site)
            ' This is a reference check, and the change call also uses
            ' ReferenceEqualityComparer. A different Site object that compares Equal still
            ' counts as a change.
            If (ns Is Site) Then Return
            ' This setter never touches myWaterNet, and the WaterNetwork setter never touches
            ' mySite. Only the constructors derive the site from the network, so later edits
            ' can leave the two pointing at different sites.
            UndoManager.ExecuteUndoablePropertyChange(Of ISiteEntity, Site)(Me, StringID, NameOf(IWaterNode.Site), mySite, ns,
                ChangingSiteEvent, AfterChangingSiteEvent, ChangedSiteEvent, ChangeSiteCanceledEvent,
                Sub(s) RaisePropertyChanged(s), SITE_PROP, NameOf(IWaterNode.Site),
                Common.Undoing.UtilFuncs.BuildChangeDescription("site",
                    TypeName, Site, ns), undos, ReferenceEqualityComparer(Of Site).INSTANCE, True)
        End Set
    End Property

#End Region

#Region " ITiedToWaterNetwork "
    ''' <summary>
    ''' Gets the water network to which this water reservoir belongs.
    ''' </summary>
    Public Property WaterNetwork As WaterNetwork Implements IWaterEntity.WaterNetwork
        Get
            Return myWaterNet
        End Get
        Set(wn As WaterNetwork)
            WaterNetwork(New UndoPack("")) = wn
        End Set
    End Property

    ''' <summary>
    ''' Sets the water network to which this water reservoir belongs and adds actions 
    ''' to the <see cref="IUndoPack"/>.
    ''' </summary>
    ''' <param name="undos">Unless you are specifically managing undo packs, use <c>New UndoPack(String.Empty)</c></param>
    Public WriteOnly Property WaterNetwork(undos As IUndoPack) As WaterNetwork Implements IWaterEntity.WaterNetwork
        Set(wn As WaterNetwork)
            ' Assigning the current network is ignored, so no undo action is recorded for it.
            If (wn Is Me.WaterNetwork) Then Return
            UndoManager.ExecuteUndoablePropertyChange(Of IWaterEntity, WaterNetwork)(Me, StringID, NameOf(IWaterEntity.WaterNetwork), myWaterNet, wn,
                ChangingWaterNetworkEvent, AfterChangingWaterNetworkEvent, ChangedWaterNetworkEvent, ChangeWaterNetworkCanceledEvent,
                Sub(s) RaisePropertyChanged(s), WN_PROP, NameOf(IWaterEntity.WaterNetwork),
                Common.Undoing.UtilFuncs.BuildChangeDescription("water network", TypeName, Me.WaterNetwork, wn), undos, Nothing, True)
        End Set
    End Property
#End Region

#Region " ILocated "

    ''' <inheritdoc />
    Public Property Location As Drawing.PointF _
        Implements ILocated.Location
        Get
            Return _loc
        End Get
        Set(value As Drawing.PointF)
            Location(New UndoPack("")) = value
        End Set
    End Property

    ''' <inheritdoc />
    Public WriteOnly Property Location(undos As IUndoPack) As Drawing.PointF _
        Implements ILocated.Location
        Set(value As Drawing.PointF)
            ' PointF equality compares X and Y exactly. Setting the same position returns
            ' before any events are raised or any undo action is recorded.
            If (value = Location) Then Return

            ' ResetLocation is the raw setter used to write the value and to undo it. This is
            ' why it must stay free of events and checks.
            UndoManager.ExecuteUndoablePropertyChange(Of ILocated, Drawing.PointF)(Me, StringID,
                LOC_TAG, _loc, value, Sub(v) ResetLocation(v),
                ChangingLocationEvent, AfterChangingLocationEvent, ChangedLocationEvent, ChangeLocationCanceledEvent,
                Sub(s) RaisePropertyChanged(s), LOC_PROP, "location change",
                Common.Entities.UtilFuncs.BuildChangeDescription(LOC_TAG, Me, Location, value), undos, Nothing, True)
        End Set
    End Property

#End Region


#Region " IRegularPeriodData "

    ''' <inheritdoc cref="IRegularPeriodData.HeadPatternValues"/>
    Public ReadOnly Property HeadPatternValues As Common.Tuples.Tuple(Of Double, Double, Double)
        Get
            Return LoadValues
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Any change to the list or to one of its items invalidates the cached load statistics, so
    ''' they are recomputed on the next request.
    ''' </summary>
    Private Sub me_ChangedHeadPatternDataList(sender As IRegularPeriodData, args As EventArgs) _
        Handles Me.ChangedLoadDataList, Me.ChangedLoadDataListItem
        ClearLoadStatCache()
    End Sub

End Class
