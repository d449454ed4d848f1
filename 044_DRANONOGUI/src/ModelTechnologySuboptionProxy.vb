' Presents a group of entities to the GUI as a single IsSelected value. The value is False when
' the group is empty, DBNull when the entities disagree, and otherwise the value they share.
' Setting it passes the old value, whether the group was mixed, and the per-entity setter to
' ExecuteSet, together with the shared _chngInfo. The handlers attached to each entity report back
' through that same _chngInfo: cancellations add their logs to it and increase its failure count,
' and changes raise PropertyChanged.
Imports DRANONO.GUI.ProxyBase
Imports DRANONO
Imports Common.Events
Imports DRANONO.DBBulkImport
Imports Common.GUI
Imports Common
Imports Common.Undoing
Imports Common.Tuples
Imports Common.Util


Public Class ModelTechnologySuboptionProxy
    Inherits EntityProxy(Of ModelTechnologySuboption)

    Public Event ChangedIsSelected As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologySuboptionProxy, ModifiedValueWithUndoEventArgs(Of Boolean))

    Public Event ChangeIsSelectedCanceled As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologySuboptionProxy, ModifyValueCanceledEventArgs(Of Boolean))

    Public Event PartialIsSelectedChange As Common.Util.UtilFuncs.TernarySub(Of ModelTechnologySuboptionProxy, Undoing.IUndoPack, ModifyValueCanceledEventArgs(Of Boolean))


    ''' <summary>
    ''' Shared between ExecuteSet and the entity handlers, so that failures and suspension during a
    ''' set are seen by both.
    ''' </summary>
    Private _chngInfo As ProxyBase.ChangeInfo

    Public Property IsSelected As Object
        Get
            If (Entities.Count = 0) Then Return False
            ' For example, if one entity is True and another is False, the result is DBNull rather
            ' than either value.
            If (AreIsSelectedsVaried()) Then Return DBNull.Value
            Return If(DirectCast(Entities.First(), TechnologySuboption).IsSelected, True, False)
        End Get
        Set(ByVal value As Object)
            ' Only a concrete Boolean can be applied to every entity, so the mixed marker is
            ' rejected along with Nothing.
            If (value Is Nothing OrElse DBNull.Value.Equals(value)) Then Throw New ApplicationException("The set portion of the ModelTechnologySubptionProxy.IsSelected method cannot accept a value of Nothing.  The value provided must be True or False.")
            Dim boolValue As Boolean = CBool(value)
            Dim oldVal As Object = Me.IsSelected
            ' A mixed old value counts as False here; whether the group was mixed is passed to
            ' ExecuteSet separately.
            Dim oldBoolValue As Boolean = (Not DBNull.Value.Equals(oldVal) AndAlso CBool(oldVal))

            Call ExecuteSet(Of Boolean, ModelTechnologySuboptionProxy)(Me, oldBoolValue, Me.AreIsSelectedsVaried(), boolValue, "IsSelected", "Selected", AddressOf SetIsSelected, _chngInfo, ChangedIsSelectedEvent, PartialIsSelectedChangeEvent, ChangeIsSelectedCanceledEvent)
        End Set
    End Property

    ''' <summary>
    ''' Keeps the first entity's value and returns True at the first entity that differs, so an
    ''' empty or single-entity group gives False.
    ''' </summary>
    Public Function AreIsSelectedsVaried() As Boolean
        Dim s As Nullable(Of Boolean) = Nothing
        For Each e In Me.Entities
            If Not s.HasValue Then
                s = DirectCast(e, TechnologySuboption).IsSelected
            ElseIf s.Value <> DirectCast(e, TechnologySuboption).IsSelected Then
                Return True
            End If
        Next
        Return False
    End Function

    Protected Overrides Sub AddEntityHandlers(ByVal ent As ModelTechnologySuboption)
        If (ent Is Nothing) Then Return
        MyBase.AddEntityHandlers(ent)
        AddHandler DirectCast(ent, TechnologySuboption).ChangeIsSelectedCanceled, AddressOf entity_ChangeIsSelectedCanceled
        AddHandler DirectCast(ent, TechnologySuboption).ChangedIsSelected, AddressOf entity_ChangedIsSelected
    End Sub

    Protected Overrides Sub RemoveEntityHandlers(ByVal ent As ModelTechnologySuboption)
        If (ent Is Nothing) Then Return
        MyBase.RemoveEntityHandlers(ent)
        RemoveHandler DirectCast(ent, TechnologySuboption).ChangeIsSelectedCanceled, AddressOf entity_ChangeIsSelectedCanceled
        RemoveHandler DirectCast(ent, TechnologySuboption).ChangedIsSelected, AddressOf entity_ChangedIsSelected
    End Sub

    ''' <summary>
    ''' Passed to ExecuteSet as a delegate and applied to each entity, recording the change in the
    ''' given undo pack.
    ''' </summary>
    Protected Shared Sub SetIsSelected(ByVal ent As ModelTechnologySuboption, ByVal value As Boolean, ByVal undos As IUndoPack)
        DirectCast(ent, TechnologySuboption).IsSelected(undos) = value
    End Sub


    Private Sub entity_ChangedIsSelected(sender As TechnologySuboption, args As ModifiedValueWithUndoEventArgs(Of Boolean))
        ' While _chngInfo reports events as suspended, per-entity changes raise no
        ' PropertyChanged.
        If (_chngInfo.EventsSuspended) Then Return
        Me.RaisePropertyChanged("IsSelected")
    End Sub

    Private Sub entity_ChangeIsSelectedCanceled(sender As TechnologySuboption, args As ModifyValueCanceledEventArgs(Of Boolean))
        ' The entity's log is merged only when a log is currently being collected, but the failure
        ' is always counted.
        If (_chngInfo.Log IsNot Nothing) Then _chngInfo.Log.Merge(args.Log)
        _chngInfo.FailCount += 1
    End Sub


    Public Sub New(ByVal tag As Object)
        MyBase.New(tag)
    End Sub

End Class
