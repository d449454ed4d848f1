' Supplies the shared base for water-network nodes: site nodes that also belong to a WaterNetwork,
' held in myWaterNet. Changing the network goes through the base undo manager, which raises the
' four change events around the assignment and records an undoable step. Derived classes supply
' installation, network-aware cloning, control attributes, unit conversion and the WNTR type name,
' while the site-only Clone overload is blocked. Serialization adds the network's GUID after the
' base data, and the constructors take the site from the given network.
Imports System.Reflection
Imports Common
Imports Common.Collections
Imports Common.Collections.UtilFuncs
Imports Common.DataManagement.EntityData
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Undoing.UtilFuncs
Imports Common.Units.Managed
Imports Common.Util.UtilFuncs

Public MustInherit Class WaterNodeEntity
	Inherits SiteNodeEntity
	Implements IWaterNode

#Region "Events"

	Public Event ChangingWaterNetwork As EventHandler(Of IWaterEntity, ModifyingValueEventArgs(Of WaterNetwork)) Implements IWaterEntity.ChangingWaterNetwork
	Public Event AfterChangingWaterNetwork As EventHandler(Of IWaterEntity, ModifyingValueEventArgs(Of WaterNetwork)) Implements IWaterEntity.AfterChangingWaterNetwork
	Public Event ChangedWaterNetwork As EventHandler(Of IWaterEntity, ModifiedValueWithUndoEventArgs(Of WaterNetwork)) Implements IWaterEntity.ChangedWaterNetwork
	Public Event ChangeWaterNetworkCanceled As EventHandler(Of IWaterEntity, ModifyValueCanceledEventArgs(Of WaterNetwork)) Implements IWaterEntity.ChangeWaterNetworkCanceled

#End Region

#Region "Member variables"

	Public MustOverride Overloads Sub Install(into As WaterNetwork, Optional ByVal undos As IUndoPack = Nothing) Implements IWaterEntity.Install

	Public MustOverride Overloads Function Clone(forWN As WaterNetwork, Optional ByVal copyUID As Boolean = False) As IWaterEntity Implements IWaterEntity.Clone
	Public MustOverride ReadOnly Property ControlAttributes As IEnumerable(Of WaterControlAttribute) Implements IWaterEntity.ControlAttributes
	Public MustOverride ReadOnly Property WNTRTypeName As String Implements IWaterEntity.WNTRTypeName
	Public MustOverride Sub ConvertAllUnits(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System, Optional undos As IUndoPack = Nothing) Implements IWaterEntity.ConvertAllUnits

	Private Const WN_ID_TAG As String = "WaterNetID"

#End Region

#Region "Properties"

	''' <summary>
	''' Constructors assign this field directly, so no change events are raised there.
	''' </summary>
	Protected WithEvents myWaterNet As WaterNetwork


	Public Property WaterNetwork As WaterNetwork Implements IWaterEntity.WaterNetwork
		Get
			Return myWaterNet
		End Get
		Set(wn As WaterNetwork)
			' Without a caller-supplied pack, the change is recorded in a new, unnamed UndoPack.
			WaterNetwork(New UndoPack("")) = wn
		End Set
	End Property

	''' <summary>
	''' Two properties share the name WaterNetwork; passing Type.EmptyTypes selects the
	''' parameterless one rather than the indexed overload.
	''' </summary>
	Private Shared ReadOnly WN_PROP As PropertyInfo = GetType(WaterNodeEntity).GetProperty("WaterNetwork", Type.EmptyTypes)
	Public WriteOnly Property WaterNetwork(undos As IUndoPack) As WaterNetwork Implements IWaterEntity.WaterNetwork
		Set(wn As WaterNetwork)
			' Reference comparison only, so assigning the current network raises no events and
			' records no undo step.
			If wn IsNot WaterNetwork Then
				' The undo manager is given the old and new values, the four event fields, the
				' property-changed callback, the reflected property and a readable description, so
				' the change can be announced, canceled or undone as one step in undos.
				MyBase.UndoManager.ExecuteUndoablePropertyChange(Of IWaterEntity, WaterNetwork)(Me, StringID, NameOf(WaterNetwork), myWaterNet, wn,
															ChangingWaterNetworkEvent, AfterChangingWaterNetworkEvent, ChangedWaterNetworkEvent, ChangeWaterNetworkCanceledEvent,
															AddressOf MyBase.RaisePropertyChanged, WN_PROP, "WaterNetwork",
															BuildChangeDescription(Of WaterNetwork)("water network", TypeName, WaterNetwork, wn), undos)
			End If
		End Set
	End Property

#End Region

	Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional ByVal sr As SiteRealization = Nothing)
		MyBase.LoadPropertyEntries(pe, sr)

		' With no network, the sub-property value is Nothing instead of an ID.
		pe.AddSubProperty("Water Network", WaterNetwork?.StringID)
	End Sub

	Public Overridable ReadOnly Property IsTerminal As Boolean Implements IWaterNode.IsTerminal
		Get
			Return False
		End Get
	End Property

	Public Overridable ReadOnly Property IsBlank As Boolean Implements IWaterNode.IsBlank
		Get
			Return False
		End Get
	End Property

	Public Overrides Function Clone(forSite As Site, Optional ByVal copyUID As Boolean = False) As ISiteEntity
		' Water nodes must be cloned through Clone(forWN), which knows the target network.
		Throw New ApplicationError("A WaterNodeEntity cannot be cloned without a microgrid.")
	End Function

	Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As System.Version, Optional errLog As Log = Nothing) As Log
		errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
		' Only the network's GUID (empty when there is no network) is written, under WN_ID_TAG, after the base data.
		into.AddGuid(WN_ID_TAG, If(myWaterNet?.GUID, Guid.Empty))
		Return errLog
	End Function

	Public Sub New(wn As WaterNetwork)
		Me.New(wn, String.Empty)
	End Sub

	Public Sub New(wn As WaterNetwork, ByVal name As String)
		' A Nothing network yields a Nothing site for the base node.
		MyBase.New(wn?.Site, name)
		myWaterNet = wn
	End Sub

	Public Sub New(copy As WaterNodeEntity, Optional ByVal copyUID As Boolean = False)
		' The copy joins the same network as its source.
		Me.New(copy, copy.WaterNetwork, copyUID)
	End Sub

	Public Sub New(copy As WaterNodeEntity, forWN As WaterNetwork, Optional ByVal copyUID As Boolean = False)
		' Unlike the (wn, name) constructor, this one reads forWN.Site directly, so forWN must not
		' be Nothing.
		MyBase.New(copy, forWN.Site, copyUID)
		myWaterNet = forWN
	End Sub

End Class
