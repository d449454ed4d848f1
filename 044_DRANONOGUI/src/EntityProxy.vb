' Presents a list of entities as one editable object. StringID and Notes read back the value the
' entities share, and setting either one applies the new value to each entity through ExecuteSet.
' During that bulk set, _chngInfo suspends the forwarded change notifications. It also gathers a
' merged log and a failure count from each entity's canceled event, and ExecuteSet uses these to
' choose a changed, partial-change or canceled event. Entity handlers are attached and detached as
' items enter and leave the list.
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util


Public Class EntityProxy(Of EntityT As IEntity)
  Inherits ProxyBase


#Region "Events"

  Public Event PartialStringIDChange As TernarySub(Of EntityProxy(Of EntityT), IUndoPack, ModifyValueCanceledEventArgs(Of String))
  Public Event ChangedStringID As EventHandler(Of EntityProxy(Of EntityT), ModifiedValueWithUndoEventArgs(Of String))
  Public Event ChangeStringIDCanceled As EventHandler(Of EntityProxy(Of EntityT), ModifyValueCanceledEventArgs(Of String))

  Public Event PartialNotesChange As TernarySub(Of EntityProxy(Of EntityT), IUndoPack, ModifyValueCanceledEventArgs(Of String))
  Public Event ChangedNotes As EventHandler(Of EntityProxy(Of EntityT), ModifiedValueWithUndoEventArgs(Of String))
  Public Event ChangeNotesCanceled As EventHandler(Of EntityProxy(Of EntityT), ModifyValueCanceledEventArgs(Of String))

#End Region


#Region "Member variables"

  ''' <summary>
  ''' WithEvents makes the AddedItem and RemovedItem handlers below run, and those subscribe each
  ''' entity's events and unsubscribe them again.
  ''' </summary>
  Private WithEvents myEntities As New UIDObservableKeyedBindingList(Of EntityT)

  ''' <summary>
  ''' Shared by both properties and passed ByRef into ExecuteSet, so the canceled handlers that
  ''' update this field and the loop in ExecuteSet work on the same ChangeInfo.
  ''' </summary>
  Private _chngInfo As ChangeInfo

#End Region


#Region "Exposed Properties"

  Public ReadOnly Property Entities As IList(Of EntityT)
    Get
      Return myEntities
    End Get
  End Property

  Public Property StringID As String
    Get
      ' An empty list and differing values both give Nothing, so a caller cannot tell those two
      ' cases apart from the result alone.
      If myEntities.Count = 0 Then
        Return Nothing

      ElseIf AreStringIDsVaried() Then
        Return Nothing

      Else
        Return myEntities.First.StringID

      End If
    End Get
    Set(value As String)
      ' The getter's value is passed as the old value, so it is Nothing when the IDs vary; the
      ' varied flag lets the undo text show "<Varied>" instead.
      ExecuteSet(Me, StringID, AreStringIDsVaried(), value, "StringID", "Name", AddressOf SetStringID,
                 _chngInfo, ChangedStringIDEvent, PartialStringIDChangeEvent, ChangeStringIDCanceledEvent)

    End Set
  End Property

  Public Property Notes As String
    Get
      If myEntities.Count = 0 Then
        Return Nothing

      ElseIf AreNotesVaried() Then
        Return Nothing

      Else
        Return myEntities.First.Notes
      End If

    End Get
    Set(value As String)
      ExecuteSet(Me, Notes, AreNotesVaried(), value, "Notes", "Notes", AddressOf SetNotes,
                 _chngInfo, ChangedNotesEvent, PartialNotesChangeEvent, ChangeNotesCanceledEvent)

    End Set
  End Property

  ''' <summary>
  ''' Compares every StringID against the first one and stops at the first mismatch. For "A","A","B"
  ''' it returns True at the third entity, and an empty or single-entity list gives False. VB's
  ''' string &lt;&gt; treats Nothing and "" as equal, so a mix of those two does not count as
  ''' varied.
  ''' </summary>
  Public Function AreStringIDsVaried() As Boolean
    Dim firstSID As String = Nothing
    Dim haveFirstSID As Boolean = False
    For Each ent As EntityT In myEntities
      If Not haveFirstSID Then
        firstSID = ent.StringID
        haveFirstSID = True
      ElseIf firstSID <> ent.StringID Then
        Return True
      End If
    Next ent
    Return False
  End Function

  Public Function AreNotesVaried() As Boolean
    Dim firstNotes As String = Nothing
    Dim haveFirstNotes As Boolean = False
    For Each ent As EntityT In myEntities
      If Not haveFirstNotes Then
        firstNotes = ent.Notes
        haveFirstNotes = True
      ElseIf firstNotes <> ent.Notes Then
        Return True
      End If
    Next ent
    Return False
  End Function

#End Region


#Region "Handling Events"

  ''' <summary>
  ''' The canceled handlers feed the failure count used by ExecuteSet, and the changed handlers
  ''' forward PropertyChanged when the change happens outside a bulk set.
  ''' </summary>
  Protected Overridable Sub AddEntityHandlers(ent As EntityT)
    If ent Is Nothing Then Return

    AddHandler ent.ChangeStringIDCanceled, AddressOf entity_ChangeStringIDCanceled
    AddHandler ent.ChangeNotesCanceled, AddressOf entity_ChangeNotesCanceled

    AddHandler ent.ChangedStringID, AddressOf entity_ChangedStringID
    AddHandler ent.ChangedNotes, AddressOf entity_ChangedNotes

  End Sub

  ''' <summary>
  ''' Must remove the same four handlers AddEntityHandlers adds, or a removed entity would keep
  ''' raising PropertyChanged and failure counts on this proxy.
  ''' </summary>
  Protected Overridable Sub RemoveEntityHandlers(ent As EntityT)
    If ent Is Nothing Then Return

    RemoveHandler ent.ChangeStringIDCanceled, AddressOf entity_ChangeStringIDCanceled
    RemoveHandler ent.ChangeNotesCanceled, AddressOf entity_ChangeNotesCanceled

    RemoveHandler ent.ChangedStringID, AddressOf entity_ChangedStringID
    RemoveHandler ent.ChangedNotes, AddressOf entity_ChangedNotes

  End Sub

#End Region


#Region "Change methods"

  Protected Shared Sub ExecuteSet(Of PropT, ProxyT As EntityProxy(Of EntityT))(proxy As ProxyT,
                                                                      currVal As PropT, currIsVaried As Boolean, newVal As PropT,
                                                                      propName As String, propDescName As String,
                                                                      applicator As TernarySub(Of EntityT, PropT, IUndoPack),
                                                                      ByRef chngInfo As ChangeInfo,
                                                                      changedVal As EventHandler(Of ProxyT, ModifiedValueWithUndoEventArgs(Of PropT)),
                                                                      partialChangedVal As TernarySub(Of ProxyT, IUndoPack, ModifyValueCanceledEventArgs(Of PropT)),
                                                                      canceledChange As EventHandler(Of ProxyT, ModifyValueCanceledEventArgs(Of PropT)))
    ' With no entities, no undo pack is built and no event is raised.
    If proxy.myEntities.Count = 0 Then Return
    Dim undos As New UndoPack("")
    undos.Tag = propName
    ' A fresh log gives the canceled handlers, which only merge when Log is set, somewhere to
    ' collect messages for this one set.
    chngInfo.Log = New Log
    ' Stops each entity's changed event from raising PropertyChanged one by one; a single
    ' notification is raised after the loop instead.
    chngInfo.EventsSuspended = True
    For Each ent As EntityT In proxy.myEntities
      applicator(ent, newVal, undos)
    Next ent
    ' Takes the log and failure count gathered during the loop.
    Dim result = chngInfo.CopyReset()
    'get the current value for logging
    Dim oldDispValue = If(currIsVaried, "<Varied>", If(currVal Is Nothing, "", currVal.ToString))

    'set the undo description
    undos.Description = "Change of " & propDescName & " of " & CStr(proxy.myEntities.Count - result.FailCount) & " entities from """ & oldDispValue & """ to """ & If(newVal Is Nothing, "", newVal.ToString) & """"

    'return if nothing changed
    If result.FailCount >= proxy.myEntities.Count Then
      ' Example: with 3 entities and 3 failures, only the canceled event fires. With 1 failure,
      ' the partial event fires, and the undo text counts 2 entities.
      canceledChange?.Invoke(proxy, New ModifyValueCanceledEventArgs(Of PropT)(result.Log, currVal, newVal, propDescName & " change"))
      Return
    End If
    ' Only when no entity refused the change is it reported as a full change with its undo pack.
    If result.FailCount = 0 Then
      changedVal?.Invoke(proxy, New ModifiedValueWithUndoEventArgs(Of PropT)(currVal, newVal, undos))
    Else
      partialChangedVal?.Invoke(proxy, undos, New ModifyValueCanceledEventArgs(Of PropT)(result.Log, currVal, newVal, propDescName & " change"))
    End If
    ' Raised after both full and partial changes, but not after a cancel.
    proxy.RaisePropertyChanged(propName)
  End Sub

  Protected Shared Sub SetStringID(ent As IStringIdentified, sid As String, undos As IUndoPack)
    ent.StringID(undos) = sid
  End Sub

  ''' <summary>
  ''' Called after the entity's handlers are attached, so overrides see an entity already wired to
  ''' the proxy.
  ''' </summary>
  Protected Overridable Sub OnEntityAdded(ent As EntityT)

  End Sub

  Protected Overridable Sub OnEntityRemoved(ent As EntityT)

  End Sub

  Protected Shared Sub SetNotes(ent As IEntity, notes As String, undos As IUndoPack)
    ent.Notes(undos) = notes
  End Sub

#End Region


#Region "Handlers for forwarded events"

  Private Sub entity_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String))
    ' During ExecuteSet this is skipped, because ExecuteSet raises the notification itself once.
    If _chngInfo.EventsSuspended Then Return
    RaisePropertyChanged(NameOf(StringID))
  End Sub

  Private Sub entity_ChangedNotes(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String))
    If _chngInfo.EventsSuspended Then Return
    RaisePropertyChanged(NameOf(Notes))
  End Sub

  Private Sub entity_ChangeStringIDCanceled(sender As IStringIdentified, args As ModifyValueCanceledEventArgs(Of String))
    ' Outside a bulk set Log may be Nothing, so nothing is merged, but the failure count still
    ' goes up.
    _chngInfo.Log?.Merge(args.Log)
    _chngInfo.FailCount += 1
  End Sub

  Private Sub entity_ChangeNotesCanceled(sender As IEntity, args As ModifyValueCanceledEventArgs(Of String))
    _chngInfo.Log?.Merge(args.Log)
    _chngInfo.FailCount += 1
  End Sub

#End Region

  ''' <summary>
  ''' Handlers are attached before the subclass hook runs.
  ''' </summary>
  Private Sub myEntities_AddedItem(sender As Object, args As ModifiedListEventArgs(Of EntityT)) Handles myEntities.AddedItem
    AddEntityHandlers(args.Item)
    OnEntityAdded(args.Item)
  End Sub

  ''' <summary>
  ''' Handlers are detached before the subclass hook runs.
  ''' </summary>
  Private Sub myEntities_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of EntityT)) Handles myEntities.RemovedItem
    RemoveEntityHandlers(args.Item)
    OnEntityRemoved(args.Item)
  End Sub

  ''' <summary>
  ''' The tag is handed straight to ProxyBase.
  ''' </summary>
  Public Sub New(tag As Object)
    MyBase.New(tag)
  End Sub

End Class
