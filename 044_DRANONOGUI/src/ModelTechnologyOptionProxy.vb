' Presents a group of ModelTechnologyOption entities to the GUI as one editable object, with
' IsSelected and IsSingleUpdate as tri-state values. Each property reads False for an empty group,
' DBNull when the entities disagree, and otherwise their shared value. A set checks the input,
' works out the old value, and hands off to the inherited ExecuteSet with a per-entity setter and
' this class's three events for that property. Handlers attached to each entity report back
' through the shared _chngInfo: cancellations merge logs and count failures, and changes raise
' PropertyChanged unless events are suspended.
Imports DRANONO
Imports Common

''' <summary>
''' Class DRANONO.GUI.ModelTechnologyOptionProxy.
''' </summary>
''' <remarks>
''' This class is not general purposed in that it assumes a specific GUI "model" and some classnames will deviate from other similar classes.
''' </remarks>
Public Class ModelTechnologyOptionProxy
    Inherits EntityProxy(Of ModelTechnologyOption)
    'FM:IgnoreEndComment

    Private _chngInfo As ProxyBase.ChangeInfo

#Region " Unbound Properties "
    ''' <summary>
    ''' These events are not raised directly here; the matching setter passes them to ExecuteSet.
    ''' </summary>
    Public Event PartialIsSelectedChange As Common.Util.UtilFuncs.TernarySub(Of ModelTechnologyOptionProxy, Undoing.IUndoPack, Events.ModifyValueCanceledEventArgs(Of Boolean))
    Public Event ChangedIsSelected As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologyOptionProxy, Events.ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeIsSelectedCanceled As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologyOptionProxy, Events.ModifyValueCanceledEventArgs(Of Boolean))
    Public Event PartialIsSingleUpdateChange As Common.Util.UtilFuncs.TernarySub(Of ModelTechnologyOptionProxy, Undoing.IUndoPack, Events.ModifyValueCanceledEventArgs(Of Boolean))
    Public Event ChangedIsSingleUpdate As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologyOptionProxy, Events.ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeIsSingleUpdateCanceled As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologyOptionProxy, Events.ModifyValueCanceledEventArgs(Of Boolean))

Public Property IsSelected As Object 'nullable bool
Get
 ' An empty group reads as False rather than DBNull.
 If Entities.Count = 0 Then
Return False
 ElseIf Me.AreIsSelectedsVaried Then
Return DBNull.Value
 Else
' Example: entities with True,True give True, while True,False give DBNull from the branch above.
Return If(CType(Entities.First(), TechnologyOption).IsSelected, True, False)
 End If
End Get
Set(ByVal value As Object) 'nullable bool
 ' The mixed state can be read but not written, so callers must pass True or False.
 If value Is Nothing OrElse DBNull.Value.Equals(value) Then
Throw New ApplicationException("The set portion of the ModelTechnologyOptionProxy.IsSelected method cannot accept a value of Nothing.  The value provided must be True or False.")
 End If
 Dim newVal As Boolean = CBool(value)
 Dim oldVal As Object = Me.IsSelected
 ' A mixed old value resolves to False, but the varied flag is passed separately, so ExecuteSet
 ' can still tell mixed from a uniform False.
 Dim oldValResolved As Boolean = Not DBNull.Value.Equals(oldVal) AndAlso CBool(oldVal)
 ' The two strings are the property name and a second name for it. SetIsSelected writes each
 ' entity, and _chngInfo collects the results.
 ExecuteSet(Of Boolean, ModelTechnologyOptionProxy)(Me, oldValResolved, Me.AreIsSelectedsVaried(), newVal, "IsSelected", "Selected", AddressOf SetIsSelected, _chngInfo, ChangedIsSelectedEvent, PartialIsSelectedChangeEvent, ChangeIsSelectedCanceledEvent)
End Set
End Property
''' <summary>
''' Works like IsSelected, using the IsSingleUpdate value and its own events.
''' </summary>
Public Property IsSingleUpdate As Object 'nullable bool
Get
 If Entities.Count = 0 Then
Return False
 ElseIf Me.AreIsSingleUpdatesVaried Then
Return DBNull.Value
 Else
Return If(CType(Entities.First(), TechnologyOption).IsSingleUpdate, True, False)
 End If
End Get
Set(ByVal value As Object) 'nullable bool
 If value Is Nothing OrElse DBNull.Value.Equals(value) Then
Throw New ApplicationException("The set portion of the ModelTechnologyOptionProxy.IsSingleUpdate method cannot accept a value of Nothing.  The value provided must be True or False.")
 End If
 Dim newVal As Boolean = CBool(value)
 Dim oldVal As Object = Me.IsSingleUpdate
 Dim oldValResolved As Boolean = Not DBNull.Value.Equals(oldVal) AndAlso CBool(oldVal)
 ExecuteSet(Of Boolean, ModelTechnologyOptionProxy)(Me, oldValResolved, Me.AreIsSingleUpdatesVaried(), newVal, "IsSingleUpdate", "Single Change", AddressOf SetIsSingleUpdate, _chngInfo, ChangedIsSingleUpdateEvent, PartialIsSingleUpdateChangeEvent, ChangeIsSingleUpdateCanceledEvent)
End Set
End Property
#End Region ' Unbound Properties
#Region " Unbound Methods "
''' <summary>
''' Compares each entity with the first and returns True at the first mismatch. Zero or one entity
''' gives False. Example: False,False,True returns True on the third entity.
''' </summary>
Public Function AreIsSelectedsVaried() As Boolean
Dim ent As ModelTechnologyOption
Dim resultM As Nullable(Of Boolean) = Nothing

For Each ent In Entities
If Not resultM.HasValue Then
 resultM = CType(ent, TechnologyOption).IsSelected
ElseIf resultM <> CType(ent, TechnologyOption).IsSelected Then
 Return True
End If
Next ent

Return False
End Function
''' <summary>
''' Same scan as AreIsSelectedsVaried, applied to IsSingleUpdate.
''' </summary>
Public Function AreIsSingleUpdatesVaried() As Boolean
Dim ent As ModelTechnologyOption
Dim resultM As Nullable(Of Boolean) = Nothing

For Each ent In Entities
If Not resultM.HasValue Then
 resultM = CType(ent, TechnologyOption).IsSingleUpdate
ElseIf resultM <> CType(ent, TechnologyOption).IsSingleUpdate Then
 Return True
End If
Next ent

Return False
End Function
#End Region ' Unbound Methods
#Region " Overrides "
Protected Overrides Sub AddEntityHandlers(ByVal ent As ModelTechnologyOption)
If ent Is Nothing Then Return

' The base handlers are attached first, then the four TechnologyOption events.
' RemoveEntityHandlers must detach the same four, or a removed entity would keep calling into this
' proxy.
MyBase.AddEntityHandlers(ent)

AddHandler CType(ent, TechnologyOption).ChangeIsSelectedCanceled, AddressOf entity_ChangeIsSelectedCanceled
AddHandler CType(ent, TechnologyOption).ChangeIsSingleUpdateCanceled, AddressOf entity_ChangeIsSingleUpdateCanceled
AddHandler CType(ent, TechnologyOption).ChangedIsSelected, AddressOf entity_ChangedIsSelected
AddHandler CType(ent, TechnologyOption).ChangedIsSingleUpdate, AddressOf entity_ChangedIsSingleUpdate
End Sub
Protected Overrides Sub RemoveEntityHandlers(ByVal ent As ModelTechnologyOption)
If ent Is Nothing Then Return

MyBase.RemoveEntityHandlers(ent)

RemoveHandler CType(ent, TechnologyOption).ChangeIsSelectedCanceled, AddressOf entity_ChangeIsSelectedCanceled
RemoveHandler CType(ent, TechnologyOption).ChangeIsSingleUpdateCanceled, AddressOf entity_ChangeIsSingleUpdateCanceled
RemoveHandler CType(ent, TechnologyOption).ChangedIsSelected, AddressOf entity_ChangedIsSelected
RemoveHandler CType(ent, TechnologyOption).ChangedIsSingleUpdate, AddressOf entity_ChangedIsSingleUpdate
End Sub
#End Region ' Overrides
#Region " Event Handlers "
''' <summary>
''' Shared per-entity callbacks for ExecuteSet. They write through the indexed property with the
''' undo pack, so each entity's change is recorded for undo.
''' </summary>
Protected Shared Sub SetIsSelected(ByVal ent As ModelTechnologyOption, ByVal value As Boolean, ByVal undos As Undoing.IUndoPack)
CType(ent, TechnologyOption).IsSelected(undos) = value
End Sub
Protected Shared Sub SetIsSingleUpdate(ByVal ent As ModelTechnologyOption, ByVal value As Boolean, ByVal undos As Undoing.IUndoPack)
CType(ent, TechnologyOption).IsSingleUpdate(undos) = value
End Sub
Private Sub entity_ChangedIsSelected(ByVal sender As TechnologyOption, ByVal args As Events.ModifiedValueWithUndoEventArgs(Of Boolean))
' While events are suspended, entity changes do not raise PropertyChanged here.
If _chngInfo.EventsSuspended Then Return
Call RaisePropertyChanged("IsSelected")
End Sub
Private Sub entity_ChangedIsSingleUpdate(ByVal sender As TechnologyOption, ByVal args As Events.ModifiedValueWithUndoEventArgs(Of Boolean))
If _chngInfo.EventsSuspended Then Return
Call RaisePropertyChanged("IsSingleUpdate")
End Sub
Private Sub entity_ChangeIsSelectedCanceled(ByVal sender As TechnologyOption, ByVal args As Events.ModifyValueCanceledEventArgs(Of Boolean))
' A cancelled entity change merges its log when one is being collected and adds one to FailCount
' for the current set.
If _chngInfo.Log IsNot Nothing Then _chngInfo.Log.Merge(args.Log)
_chngInfo.FailCount += 1
End Sub
Private Sub entity_ChangeIsSingleUpdateCanceled(ByVal sender As TechnologyOption, ByVal args As Events.ModifyValueCanceledEventArgs(Of Boolean))
If _chngInfo.Log IsNot Nothing Then _chngInfo.Log.Merge(args.Log)
_chngInfo.FailCount += 1
End Sub
#End Region ' Event Handlers
#Region " Constructors "
''' <summary>
''' The tag is passed to the base constructor unchanged.
''' </summary>
Public Sub New(ByVal tag As Object)
MyBase.New(tag)
End Sub
#End Region ' Constructors
#Region " Properties "
#End Region ' Properties
#Region " Methods "
#End Region ' Methods
#Region " Undoers "
#End Region ' Undoers
End Class
