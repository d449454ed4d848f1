' Provides the abstract base for water entities that belong to one WaterNetwork as well as to its
' site. The network reference lives in myWaterNet. Changes to it go through UndoManager, which
' raises the four change events and records the change in an undo pack. Checks, reference
' verification and serialization dereference the network, using its type-and-ID string as a label
' or its GUID as a stored reference, so they need it set. Constructors take the site from the
' network, and the site-only Clone always throws, so copies must be made through the WaterNetwork
' overload.
Imports Common
Imports Common.Collections
Imports Common.Identified
Imports Common.Serialization
Imports Common.Util
Imports Common.DataManagement
Imports Common.Undoing
Imports Common.Events
Imports Common.Logging
Imports Common.Exceptions
Imports Units = Common.Units.Managed
Imports DRANONO
Imports System.Reflection

''' <summary>
''' An abstract base class declaring required functionality for WaterEntities to satisfy MDT Solver requirements
''' </summary>
''' <remarks></remarks>
Public MustInherit Class SpecifiedUnreliableFragileWaterEntity(Of SpecT As Specification)
    Inherits SpecifiedUnreliableFragileSiteEntity(Of SpecT)
    Implements IWaterEntity

#Region "Properties"

    Public Event ChangingWaterNetwork As Common.Events.UtilFuncs.EventHandler(Of IWaterEntity, ModifyingValueEventArgs(Of WaterNetwork)) Implements IWaterEntity.ChangingWaterNetwork
    Public Event AfterChangingWaterNetwork As Common.Events.UtilFuncs.EventHandler(Of IWaterEntity, ModifyingValueEventArgs(Of WaterNetwork)) Implements IWaterEntity.AfterChangingWaterNetwork
    Public Event ChangedWaterNetwork As Common.Events.UtilFuncs.EventHandler(Of IWaterEntity, ModifiedValueWithUndoEventArgs(Of WaterNetwork)) Implements IWaterEntity.ChangedWaterNetwork
    Public Event ChangeWaterNetworkCanceled As Common.Events.UtilFuncs.EventHandler(Of IWaterEntity, ModifyValueCanceledEventArgs(Of WaterNetwork)) Implements IWaterEntity.ChangeWaterNetworkCanceled

    ''' <summary>
    ''' Archive key under which Serialize stores the network GUID.
    ''' </summary>
    Private Const WN_ID_TAG As String = "WaterNetworkID"

    Protected WithEvents myWaterNet As WaterNetwork

    Public MustOverride ReadOnly Property ControlAttributes As IEnumerable(Of WaterControlAttribute) Implements IWaterEntity.ControlAttributes

    Public MustOverride ReadOnly Property WNTRTypeName As String Implements IWaterEntity.WNTRTypeName

    ''' <summary>
    ''' Gets the water network to which this entity is associated.
    ''' </summary>
    Public Property WaterNetwork As WaterNetwork Implements IWaterEntity.WaterNetwork
        Get
            Return myWaterNet
        End Get
        Set(wn As WaterNetwork)
            ' Wraps the change in a new, separate undo pack, so it is not grouped with any pack
            ' the caller holds.
            Me.WaterNetwork(New UndoPack("")) = wn
        End Set
    End Property


    ''' <summary>
    ''' Sets the water network to which this entity is associated, recording the change in the given undo pack.
    ''' </summary>
    Public WriteOnly Property WaterNetwork(undos As IUndoPack) As WaterNetwork Implements IWaterEntity.WaterNetwork
        Set(wn As WaterNetwork)
            ' Reassigning the current network, compared by reference, returns early, so no events
            ' fire and nothing is recorded.
            If wn Is Me.WaterNetwork Then Exit Property
            UndoManager.ExecuteUndoablePropertyChange(Of IWaterEntity, WaterNetwork)(
                Me,
                StringID,
                "WaterNetwork",
                myWaterNet,
                wn,
                ChangingWaterNetworkEvent,
                AfterChangingWaterNetworkEvent,
                ChangedWaterNetworkEvent,
                ChangeWaterNetworkCanceledEvent,
                Sub(s) MyBase.RaisePropertyChanged(s),
                WN_PROP,
                "WaterNetwork",
                Common.Undoing.UtilFuncs.BuildChangeDescription("water network", TypeName, Me.WaterNetwork, wn),
                undos,
                ReferenceEqualityComparer(Of WaterNetwork).INSTANCE,
                True)
        End Set
    End Property

    ''' <summary>
    ''' EmptyTypes selects the parameterless WaterNetwork property, not the indexed one taking an
    ''' undo pack; this PropertyInfo is passed to the undo manager as the changed property.
    ''' </summary>
    Private Shared ReadOnly WN_PROP As PropertyInfo = GetType(SpecifiedUnreliableFragileWaterEntity(Of SpecT)).GetProperty("WaterNetwork", Type.EmptyTypes)

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Tells this water entity to modify the water network it is associated with
    ''' to conform to it.
    ''' </summary>
    Public MustOverride Overloads Sub Install(into As WaterNetwork, Optional undos As IUndoPack = Nothing) Implements IWaterEntity.Install

    Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)
        ' The null-conditional gives a Nothing ID instead of an exception when no network is set.
        pe.AddSubProperty("Water Network", Me.WaterNetwork?.StringID, "Location", "", Nothing, Nothing, Nothing)
    End Sub

#End Region

#Region "Checks"

    Public Overrides Function CheckRetrofitCost(Optional errLog As Log = Nothing) As Log
        ' Each check override passes the network's type-and-ID string as the owner label, so
        ' WaterNetwork must be non-null before these run.
        Return CheckRetrofitCost(FirstCharUpper(Me.WaterNetwork.GetTypeAndIDString), errLog)
    End Function

    Public Overrides Function CheckHasSpecifications(Optional errLog As Log = Nothing) As Log
        Return CheckHasSpecifications(FirstCharUpper(Me.WaterNetwork.GetTypeAndIDString), errLog)
    End Function

    Public Overrides Function CheckHasBaselineSpecification(Optional errLog As Log = Nothing) As Log
        Return CheckHasBaselineSpecification(FirstCharUpper(Me.WaterNetwork.GetTypeAndIDString), errLog)
    End Function

    Public Overrides Function CheckHasFailureModes(Optional errLog As Log = Nothing) As Log
        Return CheckHasFailureModes(FirstCharUpper(Me.WaterNetwork.GetTypeAndIDString), errLog)
    End Function

    Public MustOverride Sub ConvertAllUnits(fromSys As Units.System, toSys As Units.System, Optional undos As IUndoPack = Nothing) Implements IWaterEntity.ConvertAllUnits

    Public MustOverride Overloads Function Clone(forMG As WaterNetwork, Optional copyUID As Boolean = False) As IWaterEntity Implements IWaterEntity.Clone

    ''' <summary>
    ''' Always throws, because a water entity needs a network and a site alone cannot supply one.
    ''' </summary>
    Public Overrides Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity
        Throw New ApplicationError("A water entity cannot be cloned without a water network.")
    End Function

#End Region

#Region "Serialization"

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' Stores the network's GUID rather than the network, and requires myWaterNet to be
        ' non-null.
        into.AddGuid(WN_ID_TAG, myWaterNet.GUID)
        Return errLog
    End Function

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        Return VerifyAllReferencesResolved(FirstCharUpper(Me.WaterNetwork.GetTypeAndIDString), errLog)
    End Function

#End Region

#Region "Construction"

    ''' <summary>
    ''' Leaves myWaterNet Nothing until a network is assigned.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(wn As WaterNetwork)
        Me.New(wn, String.Empty)
    End Sub

    Public Sub New(wn As WaterNetwork, name As String)
        ' A Nothing network passes a Nothing site to the base constructor rather than throwing
        ' here.
        MyBase.New(wn?.Site, name)
        myWaterNet = wn
    End Sub

    Public Sub New(copy As SpecifiedUnreliableFragileWaterEntity(Of SpecT), Optional copyUID As Boolean = False)
        ' The copy keeps the source's network; copyUID is passed through unchanged.
        Me.New(copy, copy.WaterNetwork, copyUID)
    End Sub

    Public Sub New(copy As SpecifiedUnreliableFragileWaterEntity(Of SpecT), forWN As WaterNetwork, Optional copyUID As Boolean = False)
        ' The site comes from the target network, not from the source entity, so a copy into
        ' another network moves to that network's site.
        MyBase.New(copy, forWN?.Site, copyUID)
        myWaterNet = forWN
    End Sub

#End Region

End Class
